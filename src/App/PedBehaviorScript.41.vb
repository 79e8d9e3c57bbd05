Imports System.Runtime.CompilerServices
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            ''' <summary>
            ''' Keeps the JIT from inlining this method into its callers.
            ''' </summary>
            <MethodImpl(MethodImplOptions.NoInlining)>
            Friend Sub RunStateMachine2()
                ' forwardHit is written by two casts: the 30-unit forward ray at state 51 and the
                ' Radius-length sweep at L69 to L72. Whichever ran last is what states 112, 139
                ' and 213 read, so the shorter sweep replaces the 30-unit result when both run in
                ' one call.
                Dim forwardHit As RaycastResult
                ' isMovingVertically is set at L102 and cleared at state 167; isFalling is set at
                ' state 140 and cleared at state 118. Together they choose shouldReset at L73 or
                ' L105 and the landing result at L44 or L109.
                Dim isMovingVertically, isFalling As Boolean
                ' probeDistance is assigned 4 at state 179, 6 at state 75 and 2 at L85 and L86.
                ' The last assignment before state 72 or 139 is the one used, as the probe length
                ' at 72 and as the height limit at 139.
                Dim probeDistance As Integer
                ' Each of these three is a settled copy of a scratch result: landResult at L110,
                ' boosting at L90 and outsideRange at L92. Later states read the copy after the
                ' inner-loop scratch value has moved on.
                Dim canLand, boostActive, outOfRange As Boolean
                ' nearHit comes from the cast at state 95, whose start and end are both Target's
                ' current position, with Target itself excluded. States 169, 8, 212 and 10
                ' classify it, and the ring spawn at state 4 uses its hit point.
                Dim nearHit As RaycastResult
                ' touchingOther is the merged result from L98, read only by state 184.
                ' cooldownElapsed is the 1000 ms test from state 5 and is read at state 60.
                Dim touchingOther, cooldownElapsed As Boolean
                ' currentTime is read again from Clock before each interval (states 50, 126 and
                ' 204, and L63 to L65). Each subtraction therefore uses the time at that step, not
                ' the time when the method was entered.
                Dim currentTime As Date
                ' elapsed is reused for four intervals: since LastCheckTime (22), Timestamp (153),
                ' LastCheck3 (152) and CooldownStart (116). Each one is consumed by the state
                ' right after it. Reading elapsed anywhere else would see whichever interval was
                ' computed last.
                Dim elapsed As TimeSpan
                ' After states 83 and 165, both values lie between 0.1 and 1.0. impactStrength
                ' then scales the ring and explosion sizes and sets the tanker offset at L87.
                Dim impactStrength, newStrength As Double
                ' modelReady comes from ModelLoader at state 80. When it is False, the ring,
                ' decals and explosions are all skipped, and the pass goes straight to clearing
                ' Engaged through L61.
                Dim isStronger, modelReady As Boolean
                Dim impactPoint As Vector3
                ' decalScale is only ever set to 1.0, at state 15. angle is in degrees and is
                ' passed as the second rotation component of each ring spawn at state 4.
                Dim decalScale, angle As Double
                ' Most of these flags are set by one state and read by the next one, for example
                ' nearGround at 162 and 188. They live outside both loops because some readers are
                ' reached only after a GoTo L0, and a value must survive that jump.
                Dim nearGround, hasBoostTimer, pathClear, notGrounded, targetCheck, wasLocked, recentlyChecked, hasLevel, farAway, braking, notFalling As Boolean
                ' velocity is the snapshot taken at state 3 for the speed test at 25. groundPoint
                ' is the ground found from one unit above Target at state 13, and only state 191
                ' reads it.
                Dim velocity, groundPoint As Vector3
                ' blocked, unblocked and wasBlocked form a chain: L108 sets blocked, state 70
                ' inverts it, state 28 decides on the downward probe, and L49 and L50 copy the
                ' final blocked value for state 96.
                Dim closeToGround, shouldReset, blocked, unblocked, wasBlocked, canLandNow, conditionFailed, cooldownOver, alertOrEngaged As Boolean
                ' verticalSpeed is Target's velocity Z, read once at state 30. States 69, 158, 106
                ' and 86, and the tests at L82 and L48, all compare against that one reading, so
                ' they agree within a call even if the velocity changes meanwhile.
                Dim verticalSpeed As Double
                ' canRun comes from L114, hasAnimDict and hasAnimName from the two empty-string
                ' compares of AnimDict, animPlaying and animNotPlaying from EntityCheck.IsPlaying,
                ' speedOutOfRange from L116 and impactDetected from L120. Each one drives exactly
                ' one branch state.
                Dim actionRan, activeFlag, canRun, hasAnimDict, animNotPlaying, animPastThreshold, speedOutOfRange, alertNow, alertState, belowHeight, impactDetected, aboveMaxHeight, hasAnimName, animPlaying, targetPassed As Boolean
                ' The first pass always starts at state 21, the velocity smoothing step. Later
                ' entries through L0 use whatever resumeState was last set to.
                Dim resumeState As Integer = 21
' Outer loop head. It is entered once at the start and again by every GoTo L0.
L0:
                ' The outer Do has no exit condition. Apart from an exception, the method leaves
                ' only through the Return after End Select.
                Do
                    ' Every jump to L0 lands here and reloads state from resumeState. Any state
                    ' assigned just before a GoTo L0 is thrown away, and only resumeState decides
                    ' where the pass goes on.
                    Dim state As Integer = resumeState
                    ' Inner loop. Continue Do re-enters the Select Case with the state just
                    ' assigned, without reloading resumeState.
                    Do
                        ' Each branch writes one of these scratch values and jumps straight to the
                        ' label that copies it into a longer-lived flag, for example boosting into
                        ' boostActive at L90. None of them needs to outlive a Continue Do.
                        Dim boosting, outsideRange, touchResult, probeResult, movingResult, notFallingResult, resetResult, blockedResult, landResult, alertResult, runResult, speedResult, timeResult As Boolean
                        ' State numbers are not in any order. Many Cases only forward to another
                        ' state or to a label, and the labelled blocks after End Select are shared
                        ' by several of them.
                        Select Case state
                            Case 22
                                ' This interval feeds the 200 ms gate at state 161, which decides
                                ' whether the Level check and the 30-unit forward ray run in this
                                ' call.
                                elapsed = TimeMath.Subtract(currentTime, LastCheckTime, TimeMath.Subtraction)
                                state = 161
                                Continue Do
                            ' Case 110 and Case 123 have no statements. VB runs only the matching
                            ' Case and never falls through into Case 20, so these two reach the
                            ' Return below.
                            Case 110
                            Case 123
                            Case 20
                                ' Config.IsBoosting counts only when Target passes TargetTest. A
                                ' failing Target skips state 17 and reaches L89, which forces
                                ' boostActive False.
                                If Not PedQuery.Test(Target, PedQuery.TargetTest) Then
                                    GoTo L89
                                End If
                                state = 17
                                ' This pattern repeats through the method. When GetCurrent()
                                ' returns Nothing, the state just assigned runs next. Otherwise
                                ' control returns to L0 and resumes at resumeState.
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                ' resumeState is still 21 at this jump, so the pass restarts at
                                ' the smoothing step and moves Position2 another 5% before testing
                                ' Target again.
                                GoTo L0
                            Case 128
                            Case 50
                                ' This reading is used only by state 152 for the LastCheck3
                                ' interval, which decides the 2000 ms impact window.
                                currentTime = Clock.GetTime(Clock.TimeSource)
                                state = 152
                                Continue Do
                            Case 200
                                ' A ready model starts the ring at state 182. Otherwise state 79
                                ' jumps to L61, where Engaged is cleared and no effect is spawned.
                                If modelReady Then
                                    state = 182
                                    Continue Do
                                End If
                                state = 79
                                Continue Do
                            Case 27
                                GoTo L86
                            Case 151
                                ' This is reached after being blocked cleared both motion flags.
                                ' The following route through 210 and L66 then finds
                                ' isMovingVertically False, so landResult takes isFalling, which
                                ' is now also False.
                                Scheduler.Run(Me, Scheduler.Runner)
                                state = 210
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                state = 82
                                Continue Do
                            Case 188
                                ' When Target is 1.5 or more above impactPoint, both decals and
                                ' both explosions are skipped, and L60 clears Engaged directly.
                                If Not nearGround Then
                                    GoTo L60
                                End If
                                state = 166
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 78
                                ' The larger of the two strengths is kept, and on a tie the
                                ' overall value stays. Example: overall 0.4 and vertical 0.5
                                ' leaves impactStrength at 0.5.
                                isStronger = newStrength > impactStrength
                                state = 19
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 46
                                ' A Target that passes TargetTest gets the Stamina push at state
                                ' 194 and the call ends at 104. A failing one goes on to the
                                ' IsLocked check at state 7.
                                If targetCheck Then
                                    state = 194
                                    Continue Do
                                End If
                                state = 127
                                ' This branch has the same shape with the opposite sense. A True
                                ' HasNoCurrent() continues to state 127, and False jumps back to
                                ' L0 and resumeState.
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 119
                                GoTo L46
                            Case 143
                                ' IsActive2 True ends the call at state 23. False goes on to the
                                ' IsActive and IsDisabled tests at 149.
                                activeFlag = IsActive2
                                state = 109
                                Continue Do
                            Case 21
                                ' Moves Position2 5% of the way toward Target's current velocity
                                ' on each pass, an exponential moving average. Example: with
                                ' Position2.Z = 0 and a steady velocity Z of -20, Position2.Z is
                                ' -1 after one pass and about -3.7 after four. Because 0.05 is
                                ' below 1 it never overshoots.
                                Position2 = VectorOps.Apply(Position2, FloatMath.Multiply(VectorOps.Apply(EntityPosition.Read(Target, EntityPosition.Velocity), Position2, VectorOps.Subtraction), 0.05F, FloatMath.Multiplication), VectorOps.Addition)
                                state = 20
                                Continue Do
                            Case 87
                                ' Without a clear path the BoostTimer push at 215 is skipped, and
                                ' the IsGrounded test at L79 follows.
                                If Not pathClear Then
                                    GoTo L79
                                End If
                                state = 215
                                Continue Do
                            Case 40
                                ' State 40 is only a forward into the ring spawn at state 4. It is
                                ' used by state 11 while angle is 360 or less, and by state 148.
                                state = 4
                                Continue Do
                            Case 79
                                GoTo L61
                            Case 141
                                ' Both branches end at the MaxHeight test at L48. A detected
                                ' impact first clears IsAlert, sets the velocity to zero and runs
                                ' the scheduler (125, 203, 211).
                                If impactDetected Then
                                    state = 125
                                    Continue Do
                                End If
                                state = 44
                                Continue Do
                            Case 77
                                ' A Target that passes TargetTest clears Engaged and runs the
                                ' scheduler (168, 85) before the AnimDict check. A failing one
                                ' reaches that check directly through 119 and L46.
                                targetPassed = PedQuery.Test(Target, PedQuery.TargetTest)
                                state = 33
                                Continue Do
                            Case 168
                                ' Setting resumeState to 85 makes the GoTo L0 resume at the
                                ' scheduler step. Without it, the jump would return to the last
                                ' stored state.
                                Engaged = False
                                resumeState = 85
                                GoTo L0
                            Case 9
                                ' This is reached only when AnimDict was non-empty at 192 and the
                                ' animation was found playing at 132. It stops the same AnimDict2
                                ' and AnimDict pair that states 38, 115 and 157 use.
                                AnimationPlayer.Stop(DirectCast(Target, Ped), DirectCast(AnimDict2, String), DirectCast(AnimDict, String), 1.5, AnimationPlayer.StopSlot)
                                state = 96
                                If GetCurrent() IsNot Nothing Then
                                    Continue Do
                                End If
                                state = 110
                                Continue Do
                            Case 70
                                ' unblocked exists only so that state 28 can test the inverse.
                                ' When it is True, the downward probe at 72 gets the chance to set
                                ' blocked.
                                unblocked = Not blocked
                                resumeState = 28
                                GoTo L0
                            Case 10
                                ' An entity that fails HitTest counts as touching unless
                                ' EntityComparer finds it is Target. The value passes unchanged
                                ' through L94 and L96 to L98.
                                touchResult = Not EntityComparer.Same(HitEntityFinder.Find(nearHit, HitEntityFinder.Finder), DirectCast(Target, Entity), EntityComparer.Comparison)
                                GoTo L94
                            Case 182
                                ' The ring always starts from 0 degrees.
                                angle = 0.0
                                state = 4
                                Continue Do
                            Case 169
                                ' A cast that hit nothing makes touchingOther False at L97, and
                                ' the timed strength recompute is skipped.
                                If Not HitUtil.Test(nearHit, HitUtil.DidHit) Then
                                    GoTo L97
                                End If
                                state = 8
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                state = 4
                                Continue Do
                            Case 214
                                ' A failing Target tries the ActionRunner step at 206. A passing
                                ' one goes through state 120 to L99, which leaves pathClear False.
                                If Not PedQuery.Test(Target, PedQuery.TargetTest) Then
                                    state = 206
                                    Continue Do
                                End If
                                state = 120
                                Continue Do
                            Case 166
                                ' This is only reached after nearGround held at 188. Both decals
                                ' use the same impactPoint and the size set by decalScale at state
                                ' 15.
                                DecalEmitter.Emit(impactPoint, Global.Game.Animation.TDecalTypes.bang_concrete_bang, 2.5 * decalScale, 2.5 * decalScale, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.Emission)
                                state = 208
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                state = 57
                                Continue Do
                            Case 42
                                ' An alert context restamps LastCheck3 at state 130 before the
                                ' Height comparison at L81. A non-alert one goes straight to that
                                ' comparison at L82.
                                If Not alertState Then
                                    GoTo L82
                                End If
                                state = 130
                                Continue Do
                            Case 106
                                ' IsAlert is True when vertical speed is above -1: rising,
                                ' hovering, or sinking slower than 1.
                                IsAlert = verticalSpeed > -1.0
                                state = 135
                                Continue Do
                            Case 147
                                ' This runs after the canRun branch has cleared Engaged (187) and
                                ' IsAlert (12). The call then ends at 82, or returns through L0 to
                                ' this same step.
                                Scheduler.Run(Me, Scheduler.Runner)
                                state = 82
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 134
                                ' A locked context is unlocked, and the call ends at 32 unless
                                ' GetCurrent() returns something. In that case state 0 takes the
                                ' alert-or-engaged route through Case Else.
                                IsLocked = False
                                state = 32
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                state = 0
                                Continue Do
                            Case 174
                                ' This is the same probe call as state 72, but with a fixed 2.0
                                ' instead of probeDistance. Its result becomes pathClear directly
                                ' at L100.
                                probeResult = RayCaster.Probe(DirectCast(Target, Entity), 2.0, IntersectOptions.Everything, 0.5, False, RayCaster.Probing)
                                GoTo L100
                            Case 45
                                GoTo L42
                            Case 204
                                ' This reading is used for the LastCheckTime interval at 22 and
                                ' the 200 ms gate after it.
                                currentTime = Clock.GetTime(Clock.TimeSource)
                                state = 22
                                Continue Do
                            Case 139
                                ' blocked holds when Target is less than probeDistance above the
                                ' forward hit point. Example: Z 12 over a hit at Z 9 gives 3,
                                ' which is blocked when probeDistance is 4 but not when it is 2.
                                ' The Integer probeDistance is widened to Double for the
                                ' comparison.
                                blockedResult = EntityPosition.Read(Target, EntityPosition.Position).Z - DistanceHelper.GetPoint(forwardHit, DistanceHelper.HitPoint).Z < probeDistance
                                GoTo L108
                            Case 190
                                state = 102
                                Continue Do
                            Case 184
                                ' touchingOther True starts the once-per-second strength recompute
                                ' at 126. False skips to the BoostTimer check at L56.
                                If Not touchingOther Then
                                    GoTo L56
                                End If
                                resumeState = 126
                                GoTo L0
                            Case 136
                                GoTo L44
                            Case 74
                                GoTo L64
                            Case 32
                            Case 55
                                ' This is reached only when IsActive is False, so canRun now rests
                                ' on IsDisabled alone.
                                runResult = Not IsDisabled
                                GoTo L114
                            Case 137
                                ' ScriptCondition is only checked when canLandNow is True at state
                                ' 39.
                                conditionFailed = Not ConditionChecker2.Check(Me, ConditionChecker2.ScriptCondition)
                                state = 205
                                Continue Do
                            Case 206
                                ' A successful ActionRunner step leaves pathClear False through 49
                                ' and L99. A failed step falls back to the 2.0 probe at 174.
                                If Not ActionRunner.Run(Me, ActionRunner.[Step]) Then
                                    state = 174
                                    Continue Do
                                End If
                                state = 49
                                Continue Do
                            Case 11
                                ' Past 360 the ring is done and impactPoint and the decals come
                                ' next. Otherwise state 40 forwards to state 4 for the next spawn.
                                If angle > 360.0 Then
                                    state = 34
                                    Continue Do
                                End If
                                state = 40
                                Continue Do
                            Case 36
                                ' When the animation is not playing, the prompt, the restamp and
                                ' the play all run (160, 66, 38). When it is playing, state 91
                                ' moves to the Threshold check at 14.
                                If animNotPlaying Then
                                    state = 160
                                    Continue Do
                                End If
                                state = 91
                                Continue Do
                            Case 183
                                ' An alert context has IsAlert recomputed from verticalSpeed at
                                ' 106. A non-alert one goes to 120, which leaves pathClear False,
                                ' or to 178, which restamps LastCheck3.
                                If alertNow Then
                                    state = 106
                                    Continue Do
                                End If
                                state = 120
                                If GetCurrent() IsNot Nothing Then
                                    Continue Do
                                End If
                                state = 178
                                Continue Do
                            Case 54
                                GoTo L82
                            Case 53
                                GoTo L45
                            Case 92
                                ' Also 0.25 above impactPoint, but at 1 × impactStrength, half the
                                ' size of the effect at state 43.
                                ExplosionSpawner.Spawn(DirectCast(Global.Game.Animation.EffectAnchor, Entity), HashLookup.GetText(51906, HashLookup.LookupSlot), HashLookup.GetText(50148, HashLookup.LookupSlot), VectorMath.Transform(VectorOps.Apply(impactPoint, FloatMath.Multiply(VectorFactory.Create(VectorFactory.UpVector), 0.25F, FloatMath.Multiplication), VectorOps.Addition), VectorMath.EffectTransform), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * impactStrength, 1.0, ExplosionSpawner.Spawning)
                                state = 97
                                Continue Do
                            Case 213
                                ' A forward hit counts as an impact without consulting the timer.
                                If HitUtil.Test(forwardHit, HitUtil.DidHit) Then
                                    GoTo L117
                                End If
                                state = 50
                                Continue Do
                            Case 153
                                ' resumeState 5 makes the GoTo L0 continue at the 1000 ms test.
                                ' That test reads this value of elapsed, since Timestamp.
                                elapsed = TimeMath.Subtract(currentTime, Timestamp, TimeMath.Subtraction)
                                resumeState = 5
                                GoTo L0
                            Case 96
                                ' Blocked clears both motion flags (167, 118) and then runs the
                                ' scheduler. Unblocked goes to state 146 and L67, or ends the call
                                ' at 123.
                                If wasBlocked Then
                                    state = 167
                                    Continue Do
                                End If
                                state = 146
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                state = 123
                                Continue Do
                            Case 192
                                ' Without an animation name the call ends at 142, and the
                                ' IsPlaying check and the stop at state 9 are skipped.
                                If hasAnimName Then
                                    state = 115
                                    Continue Do
                                End If
                                state = 142
                                Continue Do
                            Case 185
                            Case 76
                                ' canRun True clears Engaged and IsAlert and runs the scheduler
                                ' (187, 12, 147). False goes to the TargetTest at 77.
                                If canRun Then
                                    state = 187
                                    Continue Do
                                End If
                                state = 64
                                Continue Do
                            Case 100
                                GoTo L101
                            Case 162
                                ' nearGround holds when Target is less than 1.5 above impactPoint.
                                ' Example: Z 10.2 over ground at 9.0 gives 1.2, so the decals are
                                ' drawn. At 1.5 or more, the pass clears Engaged instead.
                                nearGround = EntityPosition.Read(Target, EntityPosition.Position).Z - impactPoint.Z < 1.5
                                state = 188
                                Continue Do
                            Case 160
                                ' This is reached only when animNotPlaying is True at state 36.
                                ' State 66 restamps LastCheck3 before the animation starts.
                                PromptApi.Show(Me, PromptApi.Display)
                                state = 66
                                Continue Do
                            Case 165
                                ' Vertical strength comes from the smoothed vertical component,
                                ' clamped to the range 0.1 to 1, and the sign is ignored. Example:
                                ' Z = -25 gives 0.5, Z = -80 gives 1.0, and Z = -2 gives 0.04,
                                ' which is raised to 0.1.
                                newStrength = MathUtil.Max(0.1, LerpMath.Min(1.0F, MathUtil3.Abs(Position2.Z, MathUtil3.Absolute) / 50.0F, LerpMath.Minimum), MathUtil.Maximum)
                                state = 78
                                Continue Do
                            Case 187
                                ' resumeState 12 routes the GoTo L0 to the IsAlert clear. State 12
                                ' in turn sets resumeState 147 for the scheduler step.
                                Engaged = False
                                resumeState = 12
                                GoTo L0
                            Case 133
                                ' This is reached only when speedOutOfRange is False, meaning
                                ' verticalSpeed is between 0 and 1.
                                alertState = IsAlert
                                state = 39
                                If Not HasNoCurrent() Then
                                    Continue Do
                                End If
                                state = 42
                                Continue Do
                            Case 205
                                ' A failed condition goes to Engaged True and the Height reset at
                                ' 29. A passing one runs the scheduler through 190 and 102. Both
                                ' then reach the CooldownStart check at L63 to L65.
                                If conditionFailed Then
                                    state = 29
                                    Continue Do
                                End If
                                state = 190
                                Continue Do
                            Case 14
                                ' Once the animation time passes Threshold, states 122 and 101
                                ' slow it to 0.01 speed and set its time back to Threshold,
                                ' holding the pose there.
                                animPastThreshold = AnimTimeReader.GetTime(DirectCast(Target, Entity), DirectCast(AnimDict2, String), DirectCast(AnimDict, String), AnimTimeReader.Reading) > Threshold
                                state = 35
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 57
                                ' Step between ring spawns. State 11 tests > 360, so 360 itself
                                ' still gets a spawn.
                                angle += 45.0
                                state = 11
                                Continue Do
                            Case 28
                                ' A blocked result from the height test at 139 skips the probe and
                                ' is copied as it is at L50.
                                If Not unblocked Then
                                    GoTo L50
                                End If
                                state = 72
                                Continue Do
                            Case 81
                                ' An alert or engaged context tries the ActionRunner step at 145.
                                ' Otherwise the AnimDict name check runs through 58 and 121.
                                If alertOrEngaged Then
                                    state = 145
                                    Continue Do
                                End If
                                state = 58
                                Continue Do
                            Case 33
                                ' A passing Target clears Engaged and resumes at the scheduler
                                ' step 85. A failing one goes through 119 to the AnimDict check at
                                ' L46.
                                If targetPassed Then
                                    state = 168
                                    Continue Do
                                End If
                                state = 119
                                Continue Do
                            Case 2
                                ' More than 2000 ms since LastCheck3 also counts as an impact.
                                ' Example: LastCheck3 set 2.5 s ago gives True.
                                timeResult = TimeSpanMath.GetTotal(elapsed, TimeSpanMath.Milliseconds) > 2000.0
                                GoTo L118
                            Case 38
                                ' This is reached after the prompt and the LastCheck3 restamp.
                                ' State 154 then leads through L71 to the Radius-length forward
                                ' sweep.
                                PedAnimator.Play(DirectCast(Target, Ped), DirectCast(AnimDict2, String), DirectCast(AnimDict, String), 16.0, Global.Game.Animation.animFlags.unk2_air, False, 1.0, Threshold * 0.5, True, "", -8.0, -1, False, PedAnimator.Playback)
                                state = 154
                                Continue Do
                            Case 8
                                ' A hit with an entity is classified at 212. A hit with no entity
                                ' goes through 177 and L95 and counts as touching.
                                If HitUtil.Test(nearHit, HitUtil.HitEntity) Then
                                    state = 212
                                    Continue Do
                                End If
                                state = 177
                                Continue Do
                            Case 124
                                GoTo L47
                            Case 19
                                ' Both branches reach the same tanker explosion, because L87 and
                                ' L88 are adjacent labels. The only difference is whether
                                ' impactStrength was raised to newStrength at 37 first.
                                If isStronger Then
                                    state = 37
                                    Continue Do
                                End If
                                resumeState = 24
                                GoTo L0
                            Case 125
                                ' IsAlert is cleared before anything else on impact. If
                                ' HasNoCurrent() is False, control goes to the IsAlert read at 107
                                ' instead of zeroing the velocity at 203.
                                IsAlert = False
                                state = 107
                                If Not HasNoCurrent() Then
                                    Continue Do
                                End If
                                state = 203
                                Continue Do
                            Case 67
                                GoTo L49
                            Case 72
                                ' Reached only when the height test found the path unblocked, and
                                ' the downward probe then decides blocked again. A blocked result
                                ' from the height test is kept as it is.
                                blocked = Not RayCaster.Probe(DirectCast(Target, Entity), probeDistance, IntersectOptions.Everything, 0.5, False, RayCaster.Probing)
                                state = 67
                                Continue Do
                            Case 108
                                ' A true CollisionCondition forces isMovingVertically True at
                                ' L101. Otherwise ContactCondition is checked at 65.
                                If ConditionChecker2.Check(Target, ConditionChecker2.CollisionCondition) Then
                                    GoTo L101
                                End If
                                state = 65
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 142
                            Case 93
                                ' shouldReset False goes to the landing decision at L68. True goes
                                ' to the forward-hit and blocked checks starting at 112.
                                If Not shouldReset Then
                                    GoTo L68
                                End If
                                state = 112
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 34
                                ' The ground lookup starts half a unit above Target's position,
                                ' and the result is what nearGround and the decals use.
                                impactPoint = VectorMath.Transform(VectorOps.Apply(EntityPosition.Read(Target, EntityPosition.Position), FloatMath.Multiply(VectorFactory.Create(VectorFactory.UpVector), 0.5F, FloatMath.Multiplication), VectorOps.Addition), VectorMath.GroundTransform)
                                state = 15
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 164
                            Case 121
                                ' A nonzero compare result means AnimDict differs from the empty
                                ' string. This is the same test as at L46, but it is made here for
                                ' the stop branch.
                                hasAnimName = NativeInput.Compare(DirectCast(AnimDict, String), "", False, NativeInput.Comparison) <> 0
                                state = 135
                                If Not HasNoCurrent() Then
                                    Continue Do
                                End If
                                state = 192
                                Continue Do
                            Case 131
                                ' hasLevel True ends the call at 123. False casts the 30-unit
                                ' forward ray at 51.
                                If hasLevel Then
                                    state = 123
                                    Continue Do
                                End If
                                state = 71
                                Continue Do
                            Case 202
                                ' Clearing IsBraking sends the braking test at state 6 down its
                                ' non-braking route on later passes.
                                IsBraking = False
                                state = 26
                                Continue Do
                            Case 1
                                ' Level is a Byte, so any nonzero value counts. With a level set,
                                ' the pass ends at state 123; without one, it casts the 30-unit
                                ' forward ray.
                                hasLevel = Level > 0
                                state = 131
                                Continue Do
                            Case 154
                                GoTo L71
                            Case 85
                                ' This runs after targetPassed cleared Engaged at 168. The
                                ' AnimDict check at L45 and L46 follows.
                                Scheduler.Run(Me, Scheduler.Runner)
                                state = 53
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 94
                                ' More than 5 s since CooldownStart leads to state 61, which marks
                                ' Handle2 wounded.
                                cooldownOver = TimeSpanMath.GetTotal(elapsed, TimeSpanMath.Seconds) > 5.0
                                state = 129
                                Continue Do
                            Case 196
                                GoTo L109
                            Case 65
                                If Not ConditionChecker2.Check(Target, ConditionChecker2.ContactCondition) Then
                                    state = 156
                                    Continue Do
                                End If
                                state = 100
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                state = 8
                                Continue Do
                            Case 177
                                GoTo L95
                            Case 152
                                ' This is the time since LastCheck3. States 66, 130 and L52
                                ' restamp LastCheck3, so each of them restarts this window.
                                elapsed = TimeMath.Subtract(currentTime, LastCheck3, TimeMath.Subtraction)
                                state = 2
                                Continue Do
                            Case 86
                                ' Height is lowered only when belowHeight holds at L82, so it
                                ' keeps the running minimum.
                                Height = verticalSpeed
                                state = 45
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                state = 15
                                Continue Do
                            Case 5
                                ' Strengths are only recomputed when more than 1000 ms have passed
                                ' since Timestamp. State 163 then restamps it, so the recompute
                                ' happens at most once a second.
                                cooldownElapsed = TimeSpanMath.GetTotal(elapsed, TimeSpanMath.Milliseconds) > 1000.0
                                state = 60
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                state = 35
                                Continue Do
                            Case 158
                                ' This is reached only for verticalSpeed 0 or above. Anything
                                ' above 1 is out of range, the same as any negative speed at L115.
                                speedResult = verticalSpeed > 1.0
                                GoTo L116
                            Case 13
                                ' This is reached only when notFalling is True, that is, speed
                                ' above 4 with vertical velocity above -2.
                                groundPoint = VectorMath.Transform(VectorOps.Apply(EntityPosition.Read(Target, EntityPosition.Position), VectorFactory.Create(VectorFactory.UpVector), VectorOps.Addition), VectorMath.GroundTransform)
                                state = 191
                                Continue Do
                            Case 48
                                ' A positive BoostTimer leads to the IsActive2 and TargetTest
                                ' route that sets pathClear. Otherwise the IsGrounded test at L80
                                ' runs.
                                If hasBoostTimer Then
                                    state = 31
                                    Continue Do
                                End If
                                state = 186
                                Continue Do
                            Case 91
                                ' The animation is already playing, so its time is compared
                                ' against Threshold at 14.
                                state = 14
                                Continue Do
                            Case 191
                                ' closeToGround holds when Target is less than 1.0 above the
                                ' ground point found from one unit above it. Example: Z 5.6 over
                                ' ground at 5.0 gives 0.6, which is close.
                                closeToGround = EntityPosition.Read(Target, EntityPosition.Position).Z - groundPoint.Z < 1.0F
                                resumeState = 176
                                GoTo L0
                            Case 111
                                ' When out of range, resumeState 107 makes the GoTo L0 continue at
                                ' the IsAlert read.
                                If Not speedOutOfRange Then
                                    state = 133
                                    Continue Do
                                End If
                                resumeState = 107
                                GoTo L0
                            Case 24
                                GoTo L88
                            Case 140
                                ' Falling means vertical velocity below -2, so exactly -2 is not
                                ' falling.
                                isFalling = EntityPosition.Read(Target, EntityPosition.Velocity).Z < -2.0F
                                state = 179
                                Continue Do
                            Case 135
                                GoTo L51
                            Case 80
                                ' This is reached after the tanker explosion. The ring, the decals
                                ' and the smaller explosions depend on it.
                                modelReady = ModelLoader.IsReady(ModelLoader.Readiness)
                                state = 200
                                Continue Do
                            Case 82
                            Case 47
                                ' The out-of-range checks run only while boostActive is True.
                                ' Otherwise 114 and L58 skip to the BoostTimer flag, and a GoTo L0
                                ' here repeats this test because resumeState is 47.
                                If boostActive Then
                                    state = 197
                                    Continue Do
                                End If
                                state = 114
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 127
                                state = 7
                                Continue Do
                            Case 112
                                ' Without a forward hit there is no height to compare, so blocked
                                ' starts as False.
                                If Not HitUtil.Test(forwardHit, HitUtil.DidHit) Then
                                    GoTo L107
                                End If
                                state = 139
                                Continue Do
                            Case 66
                                ' Restamping LastCheck3 pushes the 2000 ms impact window two
                                ' seconds ahead from now.
                                LastCheck3 = Clock.GetTime(Clock.TimeSource)
                                state = 38
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                state = 35
                                Continue Do
                            Case 145
                                ' The step's result decides the next move. True clears Engaged and
                                ' IsAlert (56, 172); False reads IsActive2 at 143.
                                actionRan = ActionRunner.Run(Me, ActionRunner.[Step])
                                state = 144
                                Continue Do
                            Case 105
                                GoTo L53
                            Case 198
                                If Not notGrounded Then
                                    ' A grounded context checks TargetTest for the Stamina push.
                                    ' An ungrounded one ends the call at 164.
                                    state = 98
                                    Continue Do
                                End If
                                state = 164
                                Continue Do
                            Case 75
                                ' This is reached only when farAway is True at state 84.
                                probeDistance = 6
                                state = 207
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 26
                                ' Sets Target's velocity outright rather than adding to it, so any
                                ' falling speed is dropped and replaced by 10 along the forward
                                ' vector.
                                EntityActions.Apply(Target, FloatMath.Multiply(VectorFactory.Create(VectorFactory.ForwardVector), 10.0F, FloatMath.Multiplication), EntityActions.SetVelocity)
                                state = 175
                                Continue Do
                            Case 195
                                ' canLandNow is the copy that state 39 tests.
                                canLandNow = canLand
                                state = 39
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 99
                                GoTo L55
                            Case 122
                                ' With speed 0.01 and time set back to Threshold at 101, the
                                ' animation stays near Threshold on later calls.
                                EntityAnimator.SetValue(DirectCast(Target, Entity), DirectCast(AnimDict2, String), DirectCast(AnimDict, String), 0.01, EntityAnimator.Speed)
                                state = 101
                                Continue Do
                            Case 102
                                ' This is reached when ScriptCondition passes. State 63 and L63
                                ' then read the time for the CooldownStart interval.
                                Scheduler.Run(Me, Scheduler.Runner)
                                state = 63
                                Continue Do
                            Case 129
                                ' Without the 5 s cooldown, the Engaged test at L54 follows. With
                                ' it, state 61 sets IsVisibleBody.
                                If Not cooldownOver Then
                                    GoTo L54
                                End If
                                state = 61
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 44
                                GoTo L48
                            Case 176
                                ' When close to ground, IsBraking is cleared and the velocity is
                                ' set forward (202, 26). Otherwise state 117 leads through L75 to
                                ' the isMovingVertically test, or state 112 runs.
                                If closeToGround Then
                                    state = 202
                                    Continue Do
                                End If
                                state = 117
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                state = 112
                                Continue Do
                            Case 155
                                ' This snapshot of IsBraking is what state 6 tests.
                                braking = IsBraking
                                state = 6
                                Continue Do
                            Case 130
                                ' This restamp happens only when alertState is True at 42.
                                LastCheck3 = Clock.GetTime(Clock.TimeSource)
                                state = 18
                                Continue Do
                            Case 30
                                ' This is the single read of vertical velocity that every later
                                ' speed comparison in this call uses.
                                verticalSpeed = EntityPosition.Read(Target, EntityPosition.Velocity).Z
                                state = 69
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                state = 17
                                Continue Do
                            Case 179
                                ' resumeState 180 makes the GoTo L0 continue at the Distance2
                                ' test.
                                probeDistance = 4
                                resumeState = 180
                                GoTo L0
                            Case 97
                                GoTo L59
                            Case 63
                                GoTo L63
                            Case 69
                                ' A negative vertical speed counts as out of range without the
                                ' upper test. Together with state 158, only speeds from 0 to 1
                                ' inclusive leave speedOutOfRange False.
                                If verticalSpeed < 0.0 Then
                                    GoTo L115
                                End If
                                state = 158
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 101
                                ' Together with state 122, this holds the animation at Threshold
                                ' once its time has passed it.
                                EntityAnimator.SetValue(DirectCast(Target, Entity), DirectCast(AnimDict2, String), DirectCast(AnimDict, String), Threshold, EntityAnimator.Time)
                                state = 159
                                Continue Do
                            Case 84
                                ' far goes to 75 and near goes to 27. Both paths go on to the
                                ' braking snapshot at 155.
                                If farAway Then
                                    state = 75
                                    Continue Do
                                End If
                                state = 27
                                Continue Do
                            Case 98
                                ' targetCheck is read only at state 46.
                                targetCheck = PedQuery.Test(Target, PedQuery.TargetTest)
                                state = 46
                                Continue Do
                            Case 173
                                state = 1
                                Continue Do
                            Case 6
                                ' Braking reads the velocity for the speed and falling tests (3,
                                ' 25). Not braking skips them and goes through 16 to L77.
                                If braking Then
                                    state = 3
                                    Continue Do
                                End If
                                state = 16
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 148
                                ' Within range goes to the BoostTimer flag at L57. Out of range
                                ' casts nearHit at 95, or goes through 40 to the ring spawn at 4.
                                If Not outOfRange Then
                                    GoTo L57
                                End If
                                state = 95
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                state = 40
                                Continue Do
                            Case 31
                                ' IsActive2 True leaves pathClear False at L99 without probing.
                                If IsActive2 Then
                                    GoTo L99
                                End If
                                state = 214
                                Continue Do
                            Case 208
                                ' Second decal type at the same point and size as the one at state
                                ' 166.
                                DecalEmitter.Emit(impactPoint, Global.Game.Animation.TDecalTypes.bang_concrete_bang2, 2.5 * decalScale, 2.5 * decalScale, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.Emission)
                                state = 43
                                Continue Do
                            Case 52
                                ' This is reached only when the length of Position2 is not above
                                ' MaxAltitude.
                                outsideRange = Position2.Z < PedBehaviorScript.MinAltitude
                                GoTo L92
                            Case 180
                                ' Distance2 above 30 counts as far, and exactly 30 does not.
                                farAway = Distance2 > 30.0
                                state = 84
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 116
                                ' The result is tested against 5 s at state 94.
                                elapsed = TimeMath.Subtract(currentTime, CooldownStart, TimeMath.Subtraction)
                                state = 94
                                Continue Do
                            Case 113
                                GoTo L43
                            Case 203
                                ' Once an impact is detected, Target's velocity is set to zero,
                                ' after IsAlert has been cleared.
                                EntityActions.Apply(Target, VectorFactory.Create(VectorFactory.ZeroVector), EntityActions.SetVelocity)
                                state = 211
                                Continue Do
                            Case 64
                                state = 77
                                Continue Do
                            Case 62
                                ' This follows Engaged being cleared at L59 to L62. The BoostTimer
                                ' flag at L55 comes next.
                                IsAlert = False
                                state = 99
                                Continue Do
                            Case 89
                                GoTo L103
                            Case 194
                                ' The push is 0.1 × Stamina along the forward vector, with
                                ' negative Stamina clamped to 0. Example: Stamina 50 gives 5, and
                                ' Stamina -10 gives no push. This runs only when Config.IsGrounded
                                ' is True and Target passes TargetTest.
                                EntityActions.Apply(Target, FloatMath.Multiply(FloatMath.Multiply(VectorFactory.Create(VectorFactory.ForwardVector), 0.1F, FloatMath.Multiplication), CSng(MathUtil.Max(0.0, DirectCast(Config, PedBehaviorScript.PedSettings).Stamina, MathUtil.Maximum)), FloatMath.Multiplication), EntityActions.AddForce)
                                state = 104
                                Continue Do
                            Case 118
                                ' Clearing isFalling here, after isMovingVertically at 167, makes
                                ' both landing routes yield False.
                                isFalling = False
                                state = 151
                                Continue Do
                            Case 193
                                ' Recently checked ends the call at 128. Otherwise state 173 moves
                                ' to the Level check at 1.
                                If recentlyChecked Then
                                    state = 128
                                    Continue Do
                                End If
                                state = 173
                                Continue Do
                            Case 210
                                GoTo L66
                            Case 159
                                GoTo L69
                            Case 209
                                GoTo L73
                            Case 90
                                GoTo L105
                            Case 172
                                ' Following the successful ActionRunner step, the call ends at 41
                                ' unless HasNoCurrent() is False.
                                IsAlert = False
                                state = 41
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 201
                            Case 109
                                ' IsActive2 False goes to the IsActive and IsDisabled tests. True
                                ' ends the call at 23.
                                If Not activeFlag Then
                                    state = 149
                                    Continue Do
                                End If
                                state = 23
                                Continue Do
                            Case 199
                                GoTo L93
                            Case 103
                                ' This is a unit forward force, added only when verticalSpeed is
                                ' above MaxHeight. LastCheck4 is then stamped at L83.
                                EntityActions.Apply(Target, VectorFactory.Create(VectorFactory.ForwardVector), EntityActions.AddForce)
                                state = 170
                                Continue Do
                            Case 83
                                ' Overall strength comes from the smoothed speed, clamped to the
                                ' range 0.1 to 1. A length of 40 gives 0.4, 150 gives 1.0 and 3
                                ' gives 0.1. Every effect size below scales with this value, so
                                ' the floor keeps them above zero.
                                impactStrength = MathUtil.Max(0.1, LerpMath.Min(1.0F, VectorDistance2.Length(Position2, VectorDistance2.Measure) / 100.0F, LerpMath.Minimum), MathUtil.Maximum)
                                state = 165
                                Continue Do
                            Case 71
                                state = 51
                                Continue Do
                            Case 56
                                ' Engaged and then IsAlert are cleared after a successful
                                ' ActionRunner step.
                                Engaged = False
                                state = 172
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 37
                                ' impactStrength only ever rises here. State 83 resets it on each
                                ' 1000 ms recompute.
                                impactStrength = newStrength
                                state = 181
                                Continue Do
                            Case 43
                                ' Raised 0.25 above impactPoint and sized 2 × impactStrength, so
                                ' from 0.2 to 2.0.
                                ExplosionSpawner.Spawn(DirectCast(Global.Game.Animation.EffectAnchor, Entity), HashLookup.GetText(51876, HashLookup.LookupSlot), HashLookup.GetText(20754, HashLookup.LookupSlot), VectorMath.Transform(VectorOps.Apply(impactPoint, FloatMath.Multiply(VectorFactory.Create(VectorFactory.UpVector), 0.25F, FloatMath.Multiplication), VectorOps.Addition), VectorMath.EffectTransform), New Vector3(0.0F, 0.0F, 0.0F), 2.0 * impactStrength, 1.0, ExplosionSpawner.Spawning)
                                state = 92
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 35
                                ' Not past Threshold goes straight to the Radius-length sweep at
                                ' L70. Past it goes to the speed and time reset at 122.
                                If Not animPastThreshold Then
                                    GoTo L70
                                End If
                                state = 122
                                Continue Do
                            Case 120
                                GoTo L99
                            Case 126
                                ' This reading is used for the Timestamp interval at 153.
                                currentTime = Clock.GetTime(Clock.TimeSource)
                                state = 153
                                Continue Do
                            Case 132
                                ' If the animation is playing, it is stopped at 9. Otherwise
                                ' resumeState 185 ends the call at the empty Case.
                                If animPlaying Then
                                    state = 9
                                    Continue Do
                                End If
                                resumeState = 185
                                GoTo L0
                            Case 15
                                ' Decals are 2.5 × decalScale on each side, so 2.5 by 2.5 at this
                                ' fixed scale of 1.0.
                                decalScale = 1.0
                                state = 162
                                Continue Do
                            Case 215
                                ' The force magnitude is BoostTimer itself, so a BoostTimer of 3
                                ' adds 3 along the forward vector. It is reached only when
                                ' pathClear is True.
                                EntityActions.Apply(Target, FloatMath.Multiply(VectorFactory.Create(VectorFactory.ForwardVector), CSng(DirectCast(Config, PedBehaviorScript.PedSettings).BoostTimer), FloatMath.Multiplication), EntityActions.AddForce)
                                state = 105
                                If Not HasNoCurrent() Then
                                    Continue Do
                                End If
                                state = 150
                                Continue Do
                            Case 186
                                GoTo L80
                            Case 39
                                ' canLandNow False goes to the CooldownStart check at L65. True
                                ' checks ScriptCondition at 137.
                                If Not canLandNow Then
                                    GoTo L65
                                End If
                                state = 137
                                Continue Do
                            Case 146
                                GoTo L67
                            Case 163
                                ' Restamping here restarts the 1000 ms window checked at state 5.
                                Timestamp = Clock.GetTime(Clock.TimeSource)
                                state = 83
                                Continue Do
                            Case 161
                                ' Under 200 ms since LastCheckTime routes to state 128, which ends
                                ' the pass. At 200 ms or more, the Level check runs.
                                recentlyChecked = TimeSpanMath.GetTotal(elapsed, TimeSpanMath.Milliseconds) < 200.0
                                state = 193
                                Continue Do
                            Case 189
                                ' notFalling True looks up the ground at 13. Otherwise L76 goes to
                                ' the isMovingVertically test.
                                If Not notFalling Then
                                    GoTo L76
                                End If
                                state = 13
                                Continue Do
                            Case 156
                                ' movingResult is True when vertical speed exceeds 1 in either
                                ' direction. A collision, checked at state 108, forces it True
                                ' without this test.
                                movingResult = MathUtil3.Abs(EntityPosition.Read(Target, EntityPosition.Velocity).Z, MathUtil3.Absolute) > 1.0F
                                GoTo L102
                            Case 171
                                ' Reset to 0 each time Engaged is set, so positive speeds leave it
                                ' at 0 until a negative speed arrives.
                                Height = 0.0
                                state = 74
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 88
                                ' An empty AnimDict goes straight to the Radius-length sweep at
                                ' L72. Otherwise the IsPlaying check runs at 157, or state 96
                                ' runs.
                                If Not hasAnimDict Then
                                    GoTo L72
                                End If
                                state = 96
                                If GetCurrent() IsNot Nothing Then
                                    Continue Do
                                End If
                                state = 157
                                Continue Do
                            Case 59
                                ' An unlocked context goes on to the LastCheckTime gate at 204. A
                                ' locked one is unlocked at 134.
                                If Not wasLocked Then
                                    state = 204
                                    Continue Do
                                End If
                                state = 134
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 167
                                ' Being blocked clears isMovingVertically and then isFalling. If
                                ' the pass reaches L66, canLand therefore comes out False.
                                isMovingVertically = False
                                state = 118
                                Continue Do
                            Case 114
                                GoTo L58
                            Case 175
                                GoTo L74
                            Case 3
                                ' This snapshot is used for both the length test at 25 and nothing
                                ' else.
                                velocity = EntityPosition.Read(Target, EntityPosition.Velocity)
                                state = 25
                                Continue Do
                            Case 107
                                alertNow = IsAlert
                                state = 183
                                Continue Do
                            Case 25
                                ' Writing Not (… <= 4) instead of > 4 also routes a NaN length to
                                ' state 138. Speeds of 4 or less set notFalling to False through
                                ' L103.
                                If Not (VectorDistance2.Length(velocity, VectorDistance2.Measure) <= 4.0F) Then
                                    state = 138
                                    Continue Do
                                End If
                                state = 89
                                Continue Do
                            Case 178
                                GoTo L52
                            Case 144
                                ' A failed step goes to the IsActive2 read. A successful one
                                ' clears Engaged.
                                If Not actionRan Then
                                    state = 143
                                    Continue Do
                                End If
                                state = 56
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 150
                                GoTo L78
                            Case 68
                                ' Above MaxHeight adds the unit push at 103. Either way LastCheck4
                                ' is stamped and the call ends at 201.
                                If Not aboveMaxHeight Then
                                    GoTo L84
                                End If
                                state = 103
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 197
                                ' Out of range when the smoothed speed exceeds MaxAltitude, or
                                ' otherwise when its Z falls below MinAltitude. Both bounds are
                                ' compared against Position2, the smoothed velocity, not against
                                ' Target's position.
                                If VectorDistance2.Length(Position2, VectorDistance2.Measure) > PedBehaviorScript.MaxAltitude Then
                                    GoTo L91
                                End If
                                state = 52
                                Continue Do
                            Case 104
                            Case 60
                                ' This state is reached from state 5 and also through 73 and L106.
                                ' On those routes cooldownElapsed holds whatever state 5 last set
                                ' in this call, which is False if state 5 has not run, since
                                ' Boolean locals start False.
                                If Not cooldownElapsed Then
                                    GoTo L62
                                End If
                                state = 163
                                Continue Do
                            Case 73
                                ' When below, Height is lowered at 86 and the impact checks follow
                                ' through L42. When not below, 113 leads to L43 or state 60 runs.
                                If belowHeight Then
                                    state = 86
                                    Continue Do
                                End If
                                state = 113
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                state = 60
                                Continue Do
                            Case 4
                                ' Spawns an effect at the near-hit point, pitched 90 and rotated
                                ' by angle, at size 2 × impactStrength, so from 0.2 to 2.0. Angle
                                ' starts at 0 and steps by 45 until it exceeds 360, which gives
                                ' nine spawns at 0, 45, …, 360.
                                ExplosionSpawner.Spawn(DirectCast(Global.Game.Animation.EffectAnchor, Entity), HashLookup.GetText(20726, HashLookup.LookupSlot), HashLookup.GetText(20754, HashLookup.LookupSlot), VectorMath.Transform(DistanceHelper.GetPoint(nearHit, DistanceHelper.HitPoint), VectorMath.EffectTransform), New Vector3(90.0F, CSng(angle), 0.0F), 2.0 * impactStrength, 1.0, ExplosionSpawner.Spawning)
                                state = 57
                                Continue Do
                            Case 95
                                ' The cast starts and ends at Target's position and excludes
                                ' Target, so it only reports what overlaps that point.
                                nearHit = RaycastSpawner.Cast(EntityPosition.Read(Target, EntityPosition.Position), EntityPosition.Read(Target, EntityPosition.Position), 1.0F, IntersectOptions.Everything, DirectCast(Target, Entity), RaycastSpawner.Casting)
                                state = 169
                                Continue Do
                            Case 117
                                GoTo L75
                            Case 23
                            Case 212
                                ' A hit entity that passes HitTest counts as not touching at L93.
                                ' Otherwise state 10 compares it with Target.
                                If Not PedQuery.Test(HitEntityFinder.Find(nearHit, HitEntityFinder.Finder), PedQuery.HitTest) Then
                                    state = 10
                                    Continue Do
                                End If
                                state = 199
                                If HasNoCurrent() Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 61
                                ' Handle2 must hold a Menu.ScriptHost.Incidents here.
                                ' DirectCast throws InvalidCastException for any other type, and
                                ' the member set throws NullReferenceException if Handle2 is
                                ' Nothing.
                                DirectCast(Handle2, Menu.ScriptHost.Incidents).IsVisibleBody = True
                                state = 105
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                state = 8
                                Continue Do
                            Case 7
                                ' wasLocked is tested at state 59.
                                wasLocked = IsLocked
                                state = 59
                                If GetCurrent() Is Nothing Then
                                    Continue Do
                                End If
                                GoTo L0
                            Case 16
                                GoTo L77
                            Case 51
                                ' Straight ray 30 units along the forward vector from Target's
                                ' position. Its result feeds the blocked test at state 139.
                                forwardHit = Raycaster.Cast(EntityPosition.Read(Target, EntityPosition.Position), VectorOps.Apply(EntityPosition.Read(Target, EntityPosition.Position), FloatMath.Multiply(VectorFactory.Create(VectorFactory.ForwardVector), 30.0F, FloatMath.Multiplication), VectorOps.Addition), IntersectOptions.Everything, DirectCast(Target, Entity), Raycaster.Casting)
                                state = 108
                                Continue Do
                            Case 17
                                ' boostActive equals Config.IsBoosting only when Target passes
                                ' TargetTest; otherwise L89 forces it False.
                                boosting = DirectCast(Config, PedBehaviorScript.PedSettings).IsBoosting
                                GoTo L90
                            Case 157
                                ' When the animation is not playing, a prompt is shown, LastCheck3
                                ' is restamped and the animation is started.
                                animNotPlaying = Not EntityCheck.IsPlaying(DirectCast(Target, Entity), DirectCast(AnimDict2, String), DirectCast(AnimDict, String), 1.0, EntityCheck.Playing)
                                resumeState = 36
                                GoTo L0
                            Case 29
                                ' A failed ScriptCondition engages the context and restarts the
                                ' Height minimum. When the condition passes, the scheduler runs
                                ' instead.
                                Engaged = True
                                state = 171
                                Continue Do
                            Case 41
                            Case 138
                                ' This is only reached when speed is over 4. With these two strict
                                ' tests, a vertical velocity of exactly -2 is neither falling nor
                                ' not falling.
                                notFallingResult = EntityPosition.Read(Target, EntityPosition.Velocity).Z > -2.0F
                                GoTo L104
                            Case 49
                                GoTo L99
                            Case 18
                                GoTo L81
                            Case 170
                                GoTo L83
                            Case 207
                                GoTo L85
                            Case 12
                                ' resumeState 147 makes the GoTo L0 continue at the scheduler
                                ' step.
                                IsAlert = False
                                resumeState = 147
                                GoTo L0
                            Case 181
                                GoTo L87
                            Case 58
                                state = 121
                                Continue Do
                            Case 211
                                ' This follows the velocity zeroing at 203. The MaxHeight test at
                                ' L47 and L48 comes next.
                                Scheduler.Run(Me, Scheduler.Runner)
                                state = 124
                                Continue Do
                            Case 149
                                ' canRun ends up True only when both IsActive and IsDisabled are
                                ' False.
                                If IsActive Then
                                    GoTo L113
                                End If
                                state = 55
                                Continue Do
                            Case 115
                                ' resumeState 132 makes the GoTo L0 continue at the stop decision.
                                animPlaying = EntityCheck.IsPlaying(DirectCast(Target, Entity), DirectCast(AnimDict2, String), DirectCast(AnimDict, String), 1.0, EntityCheck.Playing)
                                resumeState = 132
                                GoTo L0
                            ' State 0 is set at several points but has no Case of its own, so it
                            ' lands here, as does any other unlisted number. Here it means "take
                            ' IsAlert as the alert-or-engaged result".
                            Case Else
                                alertResult = IsAlert
                                GoTo L112
                        End Select
                        ' Only states whose Case has no statements reach this line: 110, 123, 128,
                        ' 82, 32, 185, 142, 164, 201, 104, 23 and 41. Each of them ends the whole
                        ' method.
                        Return
L42:
L43:
                        ' A nonzero Fired overrides both other sources, so impactDetected is False
                        ' whatever the forward ray or the 2000 ms window say.
                        If Fired <> 0 Then
                            GoTo L119
                        End If
                        ' resumeState 213 makes the GoTo L0 continue at the forward-hit shortcut.
                        resumeState = 213
                        GoTo L0
L44:
                        ' When not moving vertically, canLand simply equals isFalling. Moving
                        ' vertically reaches L109 through 196 instead and gives True.
                        landResult = isFalling
                        GoTo L110
L45:
L46:
                        ' A non-empty AnimDict goes to the IsPlaying check at 157, or to state 96.
                        ' An empty one goes to the Radius-length sweep.
                        hasAnimDict = NativeInput.Compare(DirectCast(AnimDict, String), "", False, NativeInput.Comparison) <> 0
                        state = 88
                        Continue Do
L47:
L48:
                        ' This uses the same verticalSpeed as the Height test, and is reached
                        ' whether or not an impact was detected.
                        aboveMaxHeight = verticalSpeed > MaxHeight
                        state = 68
                        Continue Do
L49:
L50:
                        ' wasBlocked holds the final blocked value, either from the height test
                        ' alone or from the downward probe.
                        wasBlocked = blocked
                        state = 96
                        If GetCurrent() Is Nothing Then
                            Continue Do
                        End If
                        GoTo L0
L51:
L52:
                        ' This restamp restarts the 2000 ms impact window before the Height
                        ' comparison at L82.
                        LastCheck3 = Clock.GetTime(Clock.TimeSource)
                        state = 54
                        If GetCurrent() Is Nothing Then
                            Continue Do
                        End If
                        GoTo L0
L53:
L54:
                        ' Together with Case Else, this makes alertOrEngaged equal Engaged Or
                        ' IsAlert. An engaged context skips the IsAlert read and goes straight to
                        ' True.
                        If Engaged Then
                            GoTo L111
                        End If
                        state = 0
                        If GetCurrent() Is Nothing Then
                            Continue Do
                        End If
                        GoTo L0
L55:
L56:
L57:
L58:
                        ' A zero or negative BoostTimer counts as no boost timer.
                        hasBoostTimer = DirectCast(Config, PedBehaviorScript.PedSettings).BoostTimer > 0.0
                        state = 0
                        If Not HasNoCurrent() Then
                            Continue Do
                        End If
                        state = 48
                        Continue Do
L59:
L60:
L61:
L62:
                        ' This is reached from four places: after the explosions (97), when not
                        ' near ground (L60), when the model is not ready (79) and when the 1000 ms
                        ' gate fails (L62). Engaged and then IsAlert are cleared before the
                        ' BoostTimer check.
                        Engaged = False
                        state = 62
                        Continue Do
L63:
L64:
L65:
                        ' This is reached after the ScriptCondition branch, after the Height
                        ' reset, or when canLandNow is False. The CooldownStart interval is
                        ' computed next.
                        currentTime = Clock.GetTime(Clock.TimeSource)
                        state = 116
                        If GetCurrent() Is Nothing Then
                            Continue Do
                        End If
                        GoTo L0
L66:
L67:
L68:
                        ' isMovingVertically True gives landResult True through 196 and L109.
                        ' False gives isFalling through L44.
                        If Not isMovingVertically Then
                            GoTo L44
                        End If
                        state = 196
                        Continue Do
L69:
L70:
L71:
L72:
                        ' This sweep runs Radius units along the forward vector with 0.2 as an
                        ' extra argument, excluding Target. It replaces any forwardHit from state
                        ' 51, and verticalSpeed is read right after.
                        forwardHit = RaycastSpawner.Cast(EntityPosition.Read(Target, EntityPosition.Position), VectorOps.Apply(EntityPosition.Read(Target, EntityPosition.Position), FloatMath.Multiply(VectorFactory.Create(VectorFactory.ForwardVector), CSng(Radius), FloatMath.Multiplication), VectorOps.Addition), 0.2F, IntersectOptions.Everything, DirectCast(Target, Entity), RaycastSpawner.Casting)
                        state = 30
                        Continue Do
L73:
                        ' When not moving vertically, shouldReset follows isFalling. Moving
                        ' vertically reaches L105 and gives True.
                        resetResult = isFalling
                        GoTo L106
L74:
L75:
L76:
L77:
                        ' This is reached from 16, 175, 117 and L76. Every one of these paths
                        ' decides shouldReset here.
                        If Not isMovingVertically Then
                            GoTo L73
                        End If
                        state = 90
                        Continue Do
L78:
L79:
L80:
                        ' notGrounded is read only at 198, where it ends the call or leads to the
                        ' TargetTest for the Stamina push.
                        notGrounded = Not DirectCast(Config, PedBehaviorScript.PedSettings).IsGrounded
                        state = 198
                        Continue Do
L81:
L82:
                        ' Height tracks the lowest vertical speed seen since the last reset at
                        ' state 171. Example: speeds -3, -8 and -5 leave Height at -8.
                        belowHeight = verticalSpeed < Height
                        state = 73
                        Continue Do
L83:
L84:
                        ' This is stamped on both MaxHeight branches, after which the call ends at
                        ' 201.
                        LastCheck4 = Clock.GetTime(Clock.TimeSource)
                        state = 201
                        Continue Do
L85:
L86:
                        ' This sets probeDistance to 2 for the downward probe at 72 and the height
                        ' limit at 139, and is reached from both 27 and 207.
                        probeDistance = 2
                        state = 155
                        Continue Do
L87:
L88:
                        ' The tanker explosion sits 50 × (1 − impactStrength) along the forward
                        ' vector from Target. Strength 1.0 puts it at Target's position, 0.4 puts
                        ' it 30 units ahead, and the 0.1 floor caps the offset at 45.
                        ExplosionCreator.Create(VectorOps.Apply(EntityPosition.Read(Target, EntityPosition.Position), FloatMath.Multiply(FloatMath.Multiply(VectorFactory.Create(VectorFactory.ForwardVector), 50.0F, FloatMath.Multiplication), CSng(1.0 - impactStrength), FloatMath.Multiplication), VectorOps.Addition), Global.Game.Animation.TExplosionType.Tanker, 0.1, 0.5, False, True, DirectCast(Target, Entity), ExplosionCreator.Creation)
                        state = 80
                        If GetCurrent() Is Nothing Then
                            Continue Do
                        End If
                        GoTo L0
L89:
                        ' A Target failing TargetTest gives boostActive False.
                        boosting = False
L90:
                        ' resumeState 47 makes the GoTo L0 continue at the boostActive branch.
                        boostActive = boosting
                        resumeState = 47
                        GoTo L0
L91:
                        ' When the length of Position2 exceeds MaxAltitude, outsideRange is True
                        ' without checking MinAltitude.
                        outsideRange = True
L92:
                        ' outOfRange is tested at 148.
                        outOfRange = outsideRange
                        state = 148
                        If GetCurrent() Is Nothing Then
                            Continue Do
                        End If
                        GoTo L0
L93:
                        ' A ped entity that passes HitTest is reported as not touching.
                        touchResult = False
L94:
                        GoTo L96
L95:
                        ' A hit with no entity counts as touching.
                        touchResult = True
L96:
                        GoTo L98
L97:
                        ' No near hit at all counts as not touching.
                        touchResult = False
L98:
                        ' No near hit gives False, and a hit with no entity gives True. A ped
                        ' entity that passes HitTest gives False. Any other entity gives True
                        ' unless it is Target itself.
                        touchingOther = touchResult
                        state = 184
                        If HasNoCurrent() Then
                            Continue Do
                        End If
                        GoTo L0
L99:
                        ' pathClear is False when IsActive2 is set, when Target passes TargetTest,
                        ' when the ActionRunner step succeeds, or from the fallback at 183. Only
                        ' the 2.0 probe at 174 can make it True.
                        probeResult = False
L100:
                        pathClear = probeResult
                        state = 87
                        Continue Do
L101:
                        ' CollisionCondition at 108 or ContactCondition at 65 being True gives
                        ' isMovingVertically True without any speed test.
                        movingResult = True
L102:
                        isMovingVertically = movingResult
                        state = 140
                        Continue Do
L103:
                        ' A speed of 4 or less makes notFalling False without reading vertical
                        ' velocity.
                        notFallingResult = False
L104:
                        notFalling = notFallingResult
                        state = 189
                        Continue Do
L105:
                        ' Moving vertically always makes shouldReset True here.
                        resetResult = True
L106:
                        shouldReset = resetResult
                        state = 60
                        If Not HasNoCurrent() Then
                            Continue Do
                        End If
                        state = 93
                        Continue Do
L107:
                        blockedResult = False
L108:
                        ' blocked is False without a forward hit, and otherwise comes from the
                        ' height test at 139.
                        blocked = blockedResult
                        state = 70
                        Continue Do
L109:
                        ' Moving vertically gives canLand True regardless of isFalling.
                        landResult = True
L110:
                        canLand = landResult
                        state = 195
                        Continue Do
L111:
                        ' An engaged context skips reading IsAlert.
                        alertResult = True
L112:
                        alertOrEngaged = alertResult
                        state = 81
                        Continue Do
L113:
                        ' An active context cannot run, whatever IsDisabled says.
                        runResult = False
L114:
                        canRun = runResult
                        state = 76
                        If HasNoCurrent() Then
                            Continue Do
                        End If
                        state = 64
                        Continue Do
L115:
                        ' A negative verticalSpeed counts as out of range without the upper bound
                        ' test.
                        speedResult = True
L116:
                        speedOutOfRange = speedResult
                        state = 111
                        Continue Do
L117:
                        ' A forward hit counts as an impact even when more than 2000 ms have not
                        ' passed.
                        timeResult = True
L118:
                        GoTo L120
L119:
                        timeResult = False
L120:
                        ' True comes from the forward hit or from more than 2000 ms since
                        ' LastCheck3. False comes from a nonzero Fired or from 2000 ms or less.
                        impactDetected = timeResult
                        state = 141
                        ' Exit Do leaves only the inner loop. The outer loop then restarts at
                        ' resumeState, so state 141 is dropped when GetCurrent() returns
                        ' something.
                        If GetCurrent() IsNot Nothing Then
                            Exit Do
                        End If
                    Loop
                Loop
            End Sub
        End Class
    End Class
End Namespace
