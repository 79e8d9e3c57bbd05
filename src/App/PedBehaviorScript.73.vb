' Runs one tick of a staged sequence that moves a target ped to a held entity, plays animations on
' it and then releases it, with the integer Level as the stage counter. UpdateTarget first checks
' whether the target is still usable and aborts if not. It then applies a timeout and updates
' shared state on the PedContext, and runs exactly one branch for the current Level. Each branch
' pushes the target toward a computed point and raises Level when its condition is met, so the
' next call runs the next branch. _startedAt is reset at almost every transition and is the clock
' that most branches and the timeout measure against. Holder30 ends the sequence: with True on an
' abort, with False after the last stage.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Friend Class ApproachPedTask
                Inherits StateBase

                ''' <summary>
                ''' Expects to be called once per tick with Context holding a PedContext. Its own
                ''' fields (_startedAt, _offset, _velocity, _isAiming, _distanceThreshold) carry the
                ''' state from one call to the next, so the stages only advance across repeated
                ''' calls.
                ''' </summary>
                <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
                Public Overrides Sub UpdateTarget()
                    Dim now As DateTime
                    Dim elapsed As TimeSpan
                    Dim targetPosition As Vector3

                    Holder12.Invoke(Me, Holder12.Holder12Slot18)
                    ' _target is read fresh on every tick, so changing PedContext.Target switches
                    ' the ped this task drives from the next call on.
                    _target = DirectCast(Context, PedContext).Target

                    ' Abort path: if either check on the target fails, Holder30 is called with
                    ' True and nothing else in this tick runs, including the Level branch and the
                    ' attachment at the end.
                    If PedQuery.Invoke(_target, PedQuery.Target) OrElse Not ActionCheck.Invoke(_target, ActionCheck.Target) Then
                        Holder30.Invoke(Me, True, Holder30.Holder30Slot03)
                        Return
                    End If

                    ' Destination2 is cleared on every tick before anything reads it below.
                    Destination2 = New Vector3()

                    ' A Level of zero or less means the sequence is not running. The call returns
                    ' after the target checks and the Destination2 reset, but before any movement.
                    If Not (Level > 0) Then Return

                    DataFader.Invoke(DirectCast(Context, PedContext).Data, True, 1.0, DataFader.Target)

                    ' Only in stages 1 and 2, and only while not aiming, Destination follows the
                    ' point from Holder24 with False. From stage 3 on, each branch sets
                    ' Destination itself.
                    If Level < 3 Then
                        If Not _isAiming AndAlso EntityChecker.Invoke(DirectCast(HeldEntity, Entity), EntityChecker.FirstCheck) Then
                            Destination = Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01)
                        End If
                    End If

                    ' direction is derived from the vector from the target to the held entity,
                    ' taken through VectorMath.
                    Dim direction As Vector3 = VectorMath.Invoke(VectorOps.Invoke(PositionReader.Invoke(HeldEntity, PositionReader.PositionGetter), PositionReader.Invoke(_target, PositionReader.PositionGetter), VectorOps.Subtract), VectorMath.Target)

                    ' When the context is active but the held entity fails the first check, a
                    ' fixed vector from VectorFactory replaces the computed direction.
                    If DirectCast(Context, PedContext).IsActive AndAlso Not EntityChecker.Invoke(DirectCast(HeldEntity, Entity), EntityChecker.FirstCheck) Then
                        direction = VectorFactory.Invoke(VectorFactory.ThirdVector)
                    End If

                    If Not _isAiming Then
                        ' Exponential smoothing: Position moves 10% of the remaining gap toward
                        ' direction on each tick. With Position at 0 and direction at 1 it goes
                        ' 0.1, then 0.19, then 0.271, and it never overshoots. While aiming,
                        ' Position stays frozen.
                        Position = VectorOps.Invoke(Position, FloatMath.Invoke(VectorOps.Invoke(direction, Position, VectorOps.Subtract), 0.1F, FloatMath.Multiply), VectorOps.Add)
                    End If

                    targetPosition = New Vector3()
                    ' Copies Destination2 into _offset only in the first two stages. From stage 3
                    ' on, _offset is set explicitly by each branch.
                    If VectorCompare.Invoke(Destination2, targetPosition, VectorCompare.Target) AndAlso Level < 3 Then
                        _offset = Destination2
                    End If

                    ' Timeout for every stage above 1 except stage 3. If more than 2000 ms have
                    ' passed since _startedAt, the sequence aborts. Because _startedAt is reset on
                    ' each transition, each such stage gets its own 2 s budget. Stage 3 is exempt
                    ' because it waits on its own timers.
                    If Level > 1 Then
                        now = ClockHelper.Invoke(ClockHelper.NowGetter)
                        elapsed = TimeMath.Invoke(now, _startedAt, TimeMath.SubtractCall)
                        If Not (TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) <= 2000.0) AndAlso Level <> 3 Then
                            Holder30.Invoke(Me, True, Holder30.Holder30Slot03)
                            Return
                        End If
                        ' These three context flags are set on every tick after stage 1, not only
                        ' once at the transition.
                        DirectCast(Context, PedContext).IsBlended = True
                        DirectCast(Context, PedContext).IsCalm = True
                        DirectCast(Context, PedContext).IsLocked = True
                    End If

                    If Level > 3 Then
                        ' From stage 4 on, EndTime is refreshed on every tick, so it holds the
                        ' time of the most recent tick in those stages.
                        DirectCast(Context, PedContext).EndTime = ClockHelper.Invoke(ClockHelper.NowGetter)
                    End If

                    _lastPosition = Position
                    ' Z is dropped so the stored position, and the attachment anchor built from it
                    ' later, stay on the horizontal plane.
                    _lastPosition.Z = 0F

                    ' Stage 1 either waits or sets things up. If the held entity passes the first
                    ' check and the visibility test at 2.0 fails, it keeps trying Holder19 and
                    ' aborts if that returns False. Otherwise it moves to stage 2.
                    If Level = 1 Then
                        _velocity = New Vector3()
                        PedEffects.Invoke(Context, _lastPosition, False, 2.0, PedEffects.Target)
                        _isAiming = False

                        If EntityChecker.Invoke(DirectCast(HeldEntity, Entity), EntityChecker.FirstCheck) AndAlso Not NativeVisibility.Invoke(Context, DirectCast(HeldEntity, Entity), 2.0, NativeVisibility.Target) Then
                            If Not Holder19.Invoke(Context, Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), Nothing, 80, 1.0, True, Holder19.Holder19Slot01) Then
                                Holder30.Invoke(Me, True, Holder30.Holder30Slot03)
                                Return
                            End If
                        Else
                            Level = 2
                            ' Offset is the target's position in the held entity's local frame,
                            ' scaled by 1.15. A local offset of (1, 2, 0) becomes (1.15, 2.3, 0).
                            Offset = FloatMath.Invoke(BoneOps.Invoke(HeldEntity, PositionReader.Invoke(_target, PositionReader.PositionGetter), BoneOps.OffsetFromWorld), 1.15F, FloatMath.Multiply)

                            If EntityChecker.Invoke(DirectCast(HeldEntity, Entity), EntityChecker.FirstCheck) Then
                                EntityActions.Invoke(_target, PositionReader.Invoke(HeldEntity, PositionReader.SecondaryGetter), EntityActions.Target)
                                ' Entering the aiming mode ragdolls the held ped, sets _isAiming
                                ' and pins Destination to the held entity's current position.
                                ' While _isAiming is True, the smoothing step and the Destination
                                ' updates in later stages are skipped.
                                If IsActive AndAlso EntityChecker.Invoke(DirectCast(HeldEntity, Entity), EntityChecker.SecondCheck) Then
                                    PedRagdoll.Invoke(DirectCast(HeldEntity, Ped), 1000, 1000, CType(-666, PedAnimations.TRagdollType), True, True, False, PedRagdoll.Target)
                                    _isAiming = True
                                    Destination = PositionReader.Invoke(HeldEntity, PositionReader.PositionGetter)
                                End If
                            Else
                                ' When the held entity fails the first check, the target is given
                                ' a zero vector instead of the held entity's secondary position.
                                targetPosition = New Vector3()
                                EntityActions.Invoke(_target, targetPosition, EntityActions.Target)
                            End If

                            ' Starts the clock for stage 2's 2 s timeout.
                            _startedAt = ClockHelper.Invoke(ClockHelper.NowGetter)
                        End If

                    ElseIf Level = 2 Then
                        ' Stages 1 and 2 keep _velocity at zero, so the smoothed attachment offset
                        ' always starts from rest when stage 3 begins.
                        _velocity = New Vector3()
                        If _isAiming Then
                            Holder32.Invoke(Context, DirectCast(HeldEntity, Entity), Bone.SKEL_Spine3, Holder32.Holder32Slot01)
                        End If
                        PedEffects.Invoke(Context, _lastPosition, False, 2.0, PedEffects.Target)
                        PedTaskRunner.Invoke(DirectCast(_target, Ped), 10.0, PedTaskRunner.Target)
                        ' The target is driven toward Holder24's point with a gain of 10. A 0.5 m
                        ' gap along X gives a vector of (5, 0, 0).
                        EntityActions.Invoke(_target, FloatMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_target, PositionReader.PositionGetter), VectorOps.Subtract), 10.0F, FloatMath.Multiply), EntityActions.Target)

                        ' Stage 2 keeps replaying the first animation pair until EntityCheck
                        ' reports it at 1.0. Then it moves to stage 3 and restarts the clock.
                        If Not EntityCheck.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13128, TextTable.Target), TextTable.Invoke(97430, TextTable.Target), 1.0, EntityCheck.Target) Then
                            PedAnimator.Invoke(DirectCast(_target, Ped), TextTable.Invoke(13128, TextTable.Target), TextTable.Invoke(97430, TextTable.Target), 8.0, PedAnimations.animFlags.unk2_air, False, 1.0, 0.014, True, "", -8.0, -1, False, PedAnimator.Target)
                        Else
                            Level = 3
                            EntityAnimator.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13128, TextTable.Target), TextTable.Invoke(97430, TextTable.Target), 1.0, EntityAnimator.FirstMode)
                            _startedAt = ClockHelper.Invoke(ClockHelper.NowGetter)
                        End If

                    ElseIf Level = 3 Then
                        ' In stage 3 the attachment offset is smoothed toward (-45, 0, 0) by the
                        ' block at the end of the method.
                        _offset = New Vector3(-45.0F, 0F, 0F)
                        If _isAiming Then
                            Holder32.Invoke(Context, DirectCast(HeldEntity, Entity), Bone.SKEL_Spine3, Holder32.Holder32Slot01)
                        End If

                        Dim moved As Boolean = False
                        ' When the animation fails the check at 0.08, it is set back to 0.08 plus
                        ' a small random amount. Chance times 0.0015 adds a slight jitter, and
                        ' moved records that this happened.
                        If Not EntityCheck.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13128, TextTable.Target), TextTable.Invoke(97430, TextTable.Target), 0.08, EntityCheck.Target) Then
                            EntityAnimator.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13128, TextTable.Target), TextTable.Invoke(97430, TextTable.Target), 0.08 + Chance.Invoke(PedBehaviorScript.ChannelHandle, Chance.Target) * 0.0015, EntityAnimator.SecondMode)
                            moved = True
                        End If

                        If EntityChecker.Invoke(DirectCast(HeldEntity, Entity), EntityChecker.FirstCheck) AndAlso Not _isAiming Then
                            Destination = Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01)
                            If EntityChecker.Invoke(DirectCast(HeldEntity, Entity), EntityChecker.SecondCheck) AndAlso EntityChecker.Invoke(DirectCast(HeldEntity, Entity), EntityChecker.ThirdCheck) Then
                                ' While the held entity passes both the second and third checks,
                                ' the fixed SecondVector is added on top of the Holder24 point.
                                Destination = VectorOps.Invoke(Destination, VectorFactory.Invoke(VectorFactory.SecondVector), VectorOps.Add)
                            End If
                        End If

                        ' The pull toward Destination uses a gain of 2, further scaled by the
                        ' context value from Holder26. A 1 m gap with a context value of 0.5
                        ' yields a 1 m vector.
                        EntityActions.Invoke(_target, FloatMath.Invoke(FloatMath.Invoke(VectorOps.Invoke(Destination, PositionReader.Invoke(_target, PositionReader.PositionGetter), VectorOps.Subtract), 2.0F, FloatMath.Multiply), CSng(Holder26.Invoke(Context, Holder26.Holder26Slot02)), FloatMath.Multiply), EntityActions.Target)

                        Dim advance As Boolean = False
                        ' Stage 3 can only advance on a tick where the animation was reset. It
                        ' advances after 200 ms from _startedAt if _isFleeing is set. Otherwise it
                        ' advances once more than 2000 ms have passed since Timestamp.
                        If moved Then
                            now = ClockHelper.Invoke(ClockHelper.NowGetter)
                            elapsed = TimeMath.Invoke(now, _startedAt, TimeMath.SubtractCall)
                            If Not (TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) <= 200.0) AndAlso _isFleeing Then
                                advance = True
                            Else
                                now = ClockHelper.Invoke(ClockHelper.NowGetter)
                                elapsed = TimeMath.Invoke(now, Timestamp, TimeMath.SubtractCall)
                                advance = TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 2000.0
                            End If
                        End If

                        If advance Then
                            Level = 4
                            now = ClockHelper.Invoke(ClockHelper.NowGetter)
                            elapsed = TimeMath.Invoke(now, _lastCheck, TimeMath.SubtractCall)
                            ' The seconds since _lastCheck are passed with 2.0 to MathUtil. For
                            ' example, 1500 ms gives 1.5 as the second argument.
                            _elapsed = MathUtil.Invoke(2.0, TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) / 1000.0, MathUtil.Target)
                            _startedAt = ClockHelper.Invoke(ClockHelper.NowGetter)
                        End If

                    ElseIf Level = 4 Then
                        _offset = New Vector3(-35.0F, 0F, 0F)
                        If Not _isAiming AndAlso EntityChecker.Invoke(DirectCast(HeldEntity, Entity), EntityChecker.FirstCheck) Then
                            Destination = PositionReader.Invoke(HeldEntity, PositionReader.PositionGetter)
                        End If

                        ' The pull toward Holder24's point goes through VectorMath and then scales
                        ' by 80, by _distanceThreshold and by the context value. Because
                        ' _distanceThreshold ramps up, the pull grows over the first ticks of
                        ' stage 4.
                        EntityActions.Invoke(_target, FloatMath.Invoke(FloatMath.Invoke(FloatMath.Invoke(VectorMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_target, PositionReader.PositionGetter), VectorOps.Subtract), VectorMath.Target), 80.0F, FloatMath.Multiply), CSng(_distanceThreshold), FloatMath.Multiply), CSng(Holder26.Invoke(Context, Holder26.Holder26Slot02)), FloatMath.Multiply), EntityActions.Target)

                        ' _distanceThreshold rises by 0.15 per tick while it is below 1.0. From
                        ' 0.5 it goes 0.65, 0.8, 0.95, 1.1 and then stays there. Starting below 1,
                        ' it settles below 1.15.
                        If _distanceThreshold < 1.0 Then
                            _distanceThreshold += 0.15
                        End If

                        _canDetonate = NativeVisibility.Invoke(Context, DirectCast(HeldEntity, Entity), 2.0, NativeVisibility.Target)
                        targetPosition = PositionReader.Invoke(_target, PositionReader.PositionGetter)

                        ' Stage 4 ends when the target is within 1.5 units of Destination or the
                        ' visibility test at 1.0 passes. The target then gets a fixed push of
                        ' FirstVector times 2.
                        If Not (DistanceCalc.Invoke(targetPosition, Destination, DistanceCalc.Target) >= 1.5) OrElse NativeVisibility.Invoke(Context, DirectCast(HeldEntity, Entity), 1.0, NativeVisibility.Target) Then
                            Level = 5
                            EntityActions.Invoke(_target, FloatMath.Invoke(VectorFactory.Invoke(VectorFactory.FirstVector), 2.0F, FloatMath.Multiply), EntityActions.Target)
                            _startedAt = ClockHelper.Invoke(ClockHelper.NowGetter)
                        End If

                    ElseIf Level = 5 Then
                        _offset = New Vector3()
                        ' The target is pulled toward a point half a FirstVector beyond Holder24's
                        ' point, with a gain of 15 times the context value. Stage 7 uses the same
                        ' pull.
                        EntityActions.Invoke(_target, FloatMath.Invoke(FloatMath.Invoke(VectorOps.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), FloatMath.Invoke(VectorFactory.Invoke(VectorFactory.FirstVector), 0.5F, FloatMath.Multiply), VectorOps.Add), PositionReader.Invoke(_target, PositionReader.PositionGetter), VectorOps.Subtract), 15.0F, FloatMath.Multiply), CSng(Holder26.Invoke(Context, Holder26.Holder26Slot02)), FloatMath.Multiply), EntityActions.Target)

                        Dim animTime As Double = 0.235037602186203
                        ' When IsActive, the animation is positioned at a start point 0.03
                        ' earlier.
                        If IsActive Then
                            animTime = 0.205037602186203
                        End If

                        ' Like stage 2, but with the second animation pair. It keeps replaying
                        ' until the check at 1.0 passes. It then sets the animation to animTime
                        ' and 0.2 in the two modes and moves to stage 6.
                        If Not EntityCheck.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13486, TextTable.Target), TextTable.Invoke(52344, TextTable.Target), 1.0, EntityCheck.Target) Then
                            PedAnimator.Invoke(DirectCast(_target, Ped), TextTable.Invoke(13486, TextTable.Target), TextTable.Invoke(52344, TextTable.Target), 8.0, PedAnimations.animFlags.unk2_air, False, 1.0, animTime, True, "", -8.0, -1, False, PedAnimator.Target)
                        Else
                            Level = 6
                            EntityAnimator.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13486, TextTable.Target), TextTable.Invoke(52344, TextTable.Target), animTime, EntityAnimator.SecondMode)
                            EntityAnimator.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13486, TextTable.Target), TextTable.Invoke(52344, TextTable.Target), 0.2, EntityAnimator.FirstMode)
                            _startedAt = ClockHelper.Invoke(ClockHelper.NowGetter)
                        End If

                    ElseIf Level = 6 Then
                        Dim delay As Integer = 100
                        now = ClockHelper.Invoke(ClockHelper.NowGetter)
                        elapsed = TimeMath.Invoke(now, _startedAt, TimeMath.SubtractCall)
                        ' Stage 6 is a fixed 100 ms wait before stage 7, well inside the 2 s
                        ' timeout.
                        If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > delay Then
                            Level = 7
                            _startedAt = ClockHelper.Invoke(ClockHelper.NowGetter)
                            EntityAnimator.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13486, TextTable.Target), TextTable.Invoke(52344, TextTable.Target), 2.0, EntityAnimator.FirstMode)
                        End If

                    ElseIf Level = 7 Then
                        EntityActions.Invoke(_target, FloatMath.Invoke(FloatMath.Invoke(VectorOps.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), FloatMath.Invoke(VectorFactory.Invoke(VectorFactory.FirstVector), 0.5F, FloatMath.Multiply), VectorOps.Add), PositionReader.Invoke(_target, PositionReader.PositionGetter), VectorOps.Subtract), 15.0F, FloatMath.Multiply), CSng(Holder26.Invoke(Context, Holder26.Holder26Slot02)), FloatMath.Multiply), EntityActions.Target)

                        ' The second animation is held near 0.3376 with a random jitter of at most
                        ' Chance times 0.0025. The first time this reset happens, _isEngaged is
                        ' cleared and the two follow-up calls run once.
                        If Not EntityCheck.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13486, TextTable.Target), TextTable.Invoke(52344, TextTable.Target), 0.337617418766022, EntityCheck.Target) Then
                            EntityAnimator.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13486, TextTable.Target), TextTable.Invoke(52344, TextTable.Target), 0.337617418766022 + Chance.Invoke(PedBehaviorScript.ChannelHandle, Chance.Target) * 0.0025, EntityAnimator.SecondMode)
                            If _isEngaged Then
                                _isEngaged = False
                                HotkeyBinder.Invoke(Me, 100, HotkeyBinder.iff)
                                Holder27.Invoke(Me, Holder27.Holder27Slot08)
                            End If
                        End If

                        Dim finished As Boolean = True
                        ' Without _isEngaged, the stage ends on this tick. With it, the stage
                        ' waits 600 ms from _startedAt. Since the reset above clears _isEngaged,
                        ' that same tick also ends the stage.
                        If _isEngaged Then
                            now = ClockHelper.Invoke(ClockHelper.NowGetter)
                            elapsed = TimeMath.Invoke(now, _startedAt, TimeMath.SubtractCall)
                            finished = TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 600.0
                        End If

                        If finished Then
                            Level = 8
                            EntityAnimator.Invoke(DirectCast(_target, Entity), TextTable.Invoke(13486, TextTable.Target), TextTable.Invoke(52344, TextTable.Target), 0.8, EntityAnimator.FirstMode)
                            _startedAt = ClockHelper.Invoke(ClockHelper.NowGetter)
                        End If

                    ElseIf Level = 8 Then
                        EntityActions.Invoke(_target, FloatMath.Invoke(VectorFactory.Invoke(VectorFactory.FirstVector), 2.0F, FloatMath.Multiply), EntityActions.Target)
                        now = ClockHelper.Invoke(ClockHelper.NowGetter)
                        elapsed = TimeMath.Invoke(now, _startedAt, TimeMath.SubtractCall)
                        ' After 300 ms in stage 8, Holder30 is called with False, which separates
                        ' a normal finish from the aborts that pass True. It is called on every
                        ' later tick until something outside this method changes Level.
                        If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 300.0 Then
                            Holder30.Invoke(Me, False, Holder30.Holder30Slot03)
                        End If
                    End If

                    ' From stage 3 on, _velocity eases 10% per tick toward _offset. Moving from
                    ' zero toward (-45, 0, 0), X goes -4.5, then -8.55, then about -12.2.
                    ' Switching from -45 to -35 and then to 0 in later stages therefore glides
                    ' rather than jumps.
                    If Level > 2 Then
                        _velocity = VectorOps.Invoke(_velocity, FloatMath.Invoke(VectorOps.Invoke(_offset, _velocity, VectorOps.Subtract), 0.1F, FloatMath.Multiply), VectorOps.Add)
                        Dim anchor As Vector3 = _lastPosition
                        anchor.Z = 0F
                        ' The target is attached at the anchor from NativeLerp plus the smoothed
                        ' _velocity. This runs after the Level branch, so a stage that changed
                        ' this tick already uses its new _offset target.
                        AttachUtil.Invoke(DirectCast(_target, Entity), VectorOps.Invoke(NativeLerp.Invoke(anchor, 0.0, NativeLerp.Target), _velocity, VectorOps.Add), 2, True, AttachUtil.Target)
                    End If
                End Sub

            End Class
        End Class
    End Class
End Namespace
