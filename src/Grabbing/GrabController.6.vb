' Runs one tick of a staged grab in which Anchor approaches, seizes and then holds Target, with
' ActiveIndex selecting the stage. Stage 0 steers Anchor until contact and then picks an animation
' profile. Stages 1 to 3 play that clip, fire effects and attach Target to Anchor. Stage 4 keeps
' the hold going and decides when it expires. Each call runs only the current stage, so a stage
' change takes effect on the next call. StartTime, AnimDict, AnimName and the underscored timing
' fields set at contact are read by the later stages, and any exception ends the grab by setting
' ActiveIndex to -1 and clearing Target.
Namespace Grabbing
    Partial Public Class GrabController

        ''' <summary>
        ''' Advances the grab by at most one stage per call and leaves its results in the
        ''' controller's fields rather than returning anything. Every path except the approach
        ''' branch ends by calling EntityLink.Apply at the bottom.
        ''' </summary>
        Friend Sub ProcessMission()
            ' A positive Charges skips the whole tick and leaves the stage unchanged. Zero or a
            ' negative value lets it run.
            If Charges > 0 Then
                Return
            End If

            Try
                ' Computed before any stage change, so it reflects the stage on entry, not the
                ' stage this call moves to.
                IsSpawned = ActiveIndex = 4

                ' A Target that fails CheckA ends the tick without changing the stage. A Target
                ' that fails the cast throws instead, and the catch block at the end resets the
                ' grab.
                If Not EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckA) Then
                    Return
                End If

                PedWaits.Run(DirectCast(Target, GTA.Entity), 2000, PedWaits.Op)

                ' Built once from the Target and Anchor positions and reused by stage 0's push and
                ' stage 2's movement. The same expression is rebuilt inline for AimPoint and for
                ' the contact ray.
                Dim direction As GTA.Math.Vector3 = VectorMath.Apply(VectorOps.Combine(EntityPosition.Read(Target, EntityPosition.PositionA), EntityPosition.Read(Anchor, EntityPosition.PositionA), VectorOps.OpB), VectorMath.OpA)
                Dim currentTime As DateTime
                Dim elapsed As TimeSpan
                Dim position As GTA.Math.Vector3

                ' Approach stage: each call either moves Anchor closer or, once contact is judged,
                ' picks the clip and moves to stage 1.
                If ActiveIndex = 0 Then
                    currentTime = Clock.Read(Clock.Source)
                    elapsed = TimeMath.Compute(currentTime, StartTime, TimeMath.Source)
                    ' Gives up the approach once more than Index2 has passed since StartTime, in
                    ' the units of TimeSpanMath.Total. Stage 1 allows twice that, counted again
                    ' from contact.
                    If TimeSpanMath.Total(elapsed, TimeSpanMath.Source) > Index2 Then
                        IsRagdoll = True
                        ControllerSetup.Apply(Me, ControllerSetup.StepC)
                        Return
                    End If

                    ' Contact range is Weight by default. For a Target passing CheckC it becomes
                    ' 0.3 times the length of Velocity, so a length of 10 gives a range of 3,
                    ' which may be larger or smaller than Weight.
                    Dim range As Double = 1.0 * Weight
                    If EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckC) Then
                        range = VectorDistance2.Length(Velocity, VectorDistance2.Op) * 0.3
                    End If

                    position = EntityPosition.Read(Target, EntityPosition.PositionA)
                    Dim distance As Double = VectorDistance.Measure(position, EntityPosition.Read(Anchor, EntityPosition.PositionA), VectorDistance.Op)
                    ' AimPoint is refreshed only while Target is farther than Weight. Closer than
                    ' that, it keeps the value from an earlier call.
                    If distance > 1.0 * Weight Then
                        AimPoint = VectorOps.Combine(EntityPosition.Read(Target, EntityPosition.PositionA), FloatMath.Scale(VectorMath.Apply(VectorOps.Combine(EntityPosition.Read(Target, EntityPosition.PositionA), EntityPosition.Read(Anchor, EntityPosition.PositionA), VectorOps.OpB), VectorMath.OpA), 0.5F, FloatMath.Op), VectorOps.OpA)
                    End If

                    ' When true, the approach ends and the grab starts. That happens if IsLocked
                    ' is set, if Target is within range, if AimPoint is nearer Anchor than Target
                    ' is, or if EntityFilter matches in either direction.
                    Dim blocked As Boolean = IsLocked OrElse distance < range OrElse VectorDistance.Measure(AimPoint, EntityPosition.Read(Anchor, EntityPosition.PositionA), VectorDistance.Op) < distance OrElse EntityFilter.Check(Anchor, DirectCast(Target, GTA.Entity), EntityFilter.Op) OrElse EntityFilter.Check(Target, DirectCast(Anchor, GTA.Entity), EntityFilter.Op)

                    If Not blocked Then
                        ' Checked only when nothing above already ended the approach. A 0.3-radius
                        ' ray runs from Anchor along twice the direction expression, ignoring
                        ' Anchor, and a first hit on Target counts as contact.
                        Dim hit As GTA.RaycastResult = RaycastSpawner.Cast(EntityPosition.Read(Anchor, EntityPosition.PositionA), VectorOps.Combine(EntityPosition.Read(Anchor, EntityPosition.PositionA), FloatMath.Scale(VectorMath.Apply(VectorOps.Combine(EntityPosition.Read(Target, EntityPosition.PositionA), EntityPosition.Read(Anchor, EntityPosition.PositionA), VectorOps.OpB), VectorMath.OpA), 2.0F, FloatMath.Op), VectorOps.OpA), 0.3F, GTA.IntersectOptions.Everything, DirectCast(Anchor, GTA.Entity), RaycastSpawner.Op)
                        If HitUtil.Check(hit, HitUtil.CheckB) AndAlso EntityComparer.Same(HitEntityFinder.GetEntity(hit, HitEntityFinder.Op), DirectCast(Target, GTA.Entity), EntityComparer.Op) Then
                            blocked = True
                        End If
                    End If

                    ' Contact reached, so the approach ends here.
                    If blocked Then
                        IsLocked = False
                        ' A Target failing CheckE has VectorA applied to both Anchor and Target.
                        ' Otherwise Anchor gets Target's PositionB.
                        If Not EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckE) Then
                            EntityActions.Apply(Anchor, VectorFactory.Create(VectorFactory.VectorA), EntityActions.OpA)
                            EntityActions.Apply(Target, VectorFactory.Create(VectorFactory.VectorA), EntityActions.OpA)
                        Else
                            EntityActions.Apply(Anchor, EntityPosition.Read(Target, EntityPosition.PositionB), EntityActions.OpA)
                        End If

                        If Not ActionRunner.Check(Me, ActionRunner.Op) AndAlso Not IsLocked2 Then
                            AnimationPlayer2.Run(BoneLookup.Get(Anchor, BoneLookup.Op), AnimationPlayer2.OpB)
                        End If
                        ' Cleared here because only the IsNear profile sets it again. Stages 2 and
                        ' 3 use it to choose between CheckB and CheckA when they test the clip.
                        _isPaused = False

                        ' Picks one of four clip profiles. Each sets the clip plus timing values
                        ' that later stages read: _speedMultiplier and _blendOutDelay in stage 1,
                        ' _elapsedSeconds and _lastTime in stage 2, and _blendInDelay in stage 3.
                        ' This branch leaves _blendOutDelay at its previous value. Its _lastTime
                        ' of -1 makes stage 2 pass -1 × DelayTime × BlendRatio.
                        If IsNear Then
                            AnimDict = HashLookup.GetString(14660, HashLookup.Table)
                            AnimName = HashLookup.GetString(48158, HashLookup.Table)
                            _elapsedSeconds = 0.25
                            _blendInDelay = 0.24
                            _speedMultiplier = 0.33
                            _isPaused = True
                            _lastTime = -1.0
                        ElseIf EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckB) OrElse (EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckD) AndAlso Not IsDead) OrElse ModelFilter.Matches(ModelLoader2.GetModel(Target, ModelLoader2.Op), ModelFilter.FilterA) OrElse ModelFilter.Matches(ModelLoader2.GetModel(Target, ModelLoader2.Op), ModelFilter.FilterB) OrElse ModelFilter.Matches(ModelLoader2.GetModel(Target, ModelLoader2.Op), ModelFilter.FilterC) Then
                            ' The three right-hand bone variants share one profile. Every other
                            ' GrabBone gets the second.
                            If GrabBone = GTA.Bone.SKEL_R_Hand OrElse GrabBone = GTA.Bone.PH_R_Hand OrElse GrabBone = GTA.Bone.IK_R_Hand Then
                                AnimDict = HashLookup.GetString(15730, HashLookup.Table)
                                AnimName = HashLookup.GetString(48190, HashLookup.Table)
                                _elapsedSeconds = 0.174
                                _blendInDelay = 0.598
                                _lastTime = 2.0
                                _speedMultiplier = 0.0
                                _blendOutDelay = 8.0
                            Else
                                AnimDict = HashLookup.GetString(14876, HashLookup.Table)
                                AnimName = HashLookup.GetString(48226, HashLookup.Table)
                                _speedMultiplier = 0.36
                                _elapsedSeconds = 0.4
                                _blendInDelay = 0.46
                                _lastTime = 1.0
                                _blendOutDelay = 4.0
                            End If
                        Else
                            AnimDict = HashLookup.GetString(15412, HashLookup.Table)
                            AnimName = HashLookup.GetString(48258, HashLookup.Table)
                            _elapsedSeconds = 0.617
                            _blendInDelay = 0.94
                            _lastTime = 2.0
                            _speedMultiplier = 0.0
                            _blendOutDelay = 8.0
                        End If

                        ' Restarting the clock makes the stage 1 timeout count from contact rather
                        ' than from when the approach began.
                        StartTime = Clock.Read(Clock.Source)
                        ControllerSetup.Apply(Me, ControllerSetup.StepD)
                        ' With IsLocked2 set, the grab jumps straight to stage 3, skipping the
                        ' clip start and the effects. Stage 3 then passes its test at once,
                        ' because IsLocked2 is still true.
                        ActiveIndex = 1
                        If IsLocked2 Then
                            ActiveIndex = 3
                        End If
                    Else
                        ' Still approaching: push Anchor and return.
                        If EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckB) Then
                            AnimationControl.Set(DirectCast(Target, GTA.Ped), False, AnimationControl.OpA)
                        End If
                        ' Level rises by MaxDistance per call while below Height and can overshoot
                        ' by up to one step. For example, Level 9 with Height 10 and MaxDistance 2
                        ' becomes 11.
                        If Level < Height Then
                            Level += 1.0 * MaxDistance
                        End If
                        ' IsTriggered runs StepE and also forces the push below even when Target
                        ' is within 5.
                        If IsTriggered Then
                            ControllerSetup.Apply(Me, ControllerSetup.StepE)
                        End If

                        position = EntityPosition.Read(Anchor, EntityPosition.PositionA)
                        If VectorDistance.Measure(position, EntityPosition.Read(Target, EntityPosition.PositionA), VectorDistance.Op) > 5.0F OrElse IsTriggered Then
                            Dim offset As GTA.Math.Vector3 = direction
                            ' Ground probe against map geometry only, cast from Anchor's position
                            ' to a point built from the bone transform of 2×VectorB plus
                            ' 3×VectorC.
                            Dim groundHit As GTA.RaycastResult = GroundRaycaster.Cast(EntityPosition.Read(Anchor, EntityPosition.PositionA), VectorOps.Combine(BoneOps.Transform(Anchor, FloatMath.Scale(VectorFactory.Create(VectorFactory.VectorB), 2.0F, FloatMath.Op), BoneOps.Op), FloatMath.Scale(VectorFactory.Create(VectorFactory.VectorC), 3.0F, FloatMath.Op), VectorOps.OpA), GTA.IntersectOptions.Map, GroundRaycaster.Op)
                            If HitUtil.Check(groundHit, HitUtil.CheckA) AndAlso Not PedQuery.Check(Anchor, PedQuery.CheckA) Then
                                ' Sets the vertical push to groundZ + 0.9 − anchorZ, steering
                                ' Anchor toward 0.9 above the ground. With anchor Z 10 and ground
                                ' Z 8, the result is −1.1. It is skipped when the probe misses or
                                ' Anchor passes CheckA.
                                offset.Z = CSng((EntityPosition.Read(Anchor, EntityPosition.PositionA).Z - 0.9 - DistanceHelper.GetPoint(groundHit, DistanceHelper.Op).Z) * -1.0)
                            End If
                            ' Moves the persistent _smoothing value 10% of the way to the target Z
                            ' each call. Starting from 0 with a target of −1.1, it becomes −0.11
                            ' and then −0.209. Without a ground hit it eases toward direction's
                            ' own Z.
                            _smoothing += (offset.Z - _smoothing) * 0.1
                            offset.Z = CSng(_smoothing)
                            ' The applied vector is the smoothed offset scaled by Level and then
                            ' by SpawnDelay, so the push grows as Level ramps up.
                            EntityActions.Apply(Anchor, FloatMath.Scale(FloatMath.Scale(offset, CSng(Level), FloatMath.Op), CSng(SpawnDelay), FloatMath.Op), EntityActions.OpA)
                        End If
                        ' Returning here skips the EntityLink and ragdoll block after the stages,
                        ' which therefore runs only for stages 1 to 4.
                        EntityActions.Apply(Anchor, NativeLerp.Apply(direction, 0.0, NativeLerp.Op), EntityActions.OpB)
                        Return
                    End If

                ElseIf ActiveIndex = 1 Then
                    ' Clip start: ends the grab through StepC once twice Index2 has passed since
                    ' contact.
                    currentTime = Clock.Read(Clock.Source)
                    elapsed = TimeMath.Compute(currentTime, StartTime, TimeMath.Source)
                    If TimeSpanMath.Total(elapsed, TimeSpanMath.Source) > Index2 * 2 Then
                        ControllerSetup.Apply(Me, ControllerSetup.StepC)
                        Return
                    End If

                    ' Replays the clip until the check at 1.0 passes, then moves to stage 2. While
                    ' IsLocked2 stays set, only the timeout leaves this stage.
                    If IsLocked2 OrElse Not EntityCheck.Check(DirectCast(Anchor, GTA.Entity), DirectCast(AnimDict, String), DirectCast(AnimName, String), 1.0, EntityCheck.CheckA) Then
                        PedAnimator.Play(DirectCast(Anchor, GTA.Ped), DirectCast(AnimDict, String), DirectCast(AnimName, String), _blendOutDelay, Game.Animation.animFlags.unk2_air, False, 1.0, _speedMultiplier, True, "", -8.0, -1, False, PedAnimator.Op)
                    Else
                        ActiveIndex = 2
                    End If

                ElseIf ActiveIndex = 2 Then
                    ' Each call passes _lastTime × DelayTime × BlendRatio to the animator. With
                    ' the right-hand profile that is 2 × DelayTime × BlendRatio.
                    EntityAnimator.Apply(DirectCast(Anchor, GTA.Entity), DirectCast(AnimDict, String), DirectCast(AnimName, String), _lastTime * DelayTime * BlendRatio, EntityAnimator.OpA)
                    position = EntityPosition.Read(Anchor, EntityPosition.PositionA)
                    ' Drags Anchor along direction, scaled by Threshold and SpawnDelay, only while
                    ' it is more than 2 from Target and EntityFilter does not match.
                    If VectorDistance.Measure(position, EntityPosition.Read(Target, EntityPosition.PositionA), VectorDistance.Op) > 2.0F AndAlso Not EntityFilter.Check(Anchor, DirectCast(Target, GTA.Entity), EntityFilter.Op) Then
                        EntityActions.Apply(Anchor, FloatMath.Scale(FloatMath.Scale(direction, CSng(Threshold), FloatMath.Op), CSng(SpawnDelay), FloatMath.Op), EntityActions.OpA)
                    End If
                    EntityActions.Apply(Anchor, NativeLerp.Apply(direction, 0.0, NativeLerp.Op), EntityActions.OpB)

                    ' The impact point is reached when the clip fails the check at
                    ' _elapsedSeconds. CheckB is used while _isPaused is set and CheckA otherwise.
                    ' IsLocked2 forces the impact at once.
                    If IsLocked2 OrElse (Not _isPaused AndAlso Not EntityCheck.Check(DirectCast(Anchor, GTA.Entity), DirectCast(AnimDict, String), DirectCast(AnimName, String), _elapsedSeconds, EntityCheck.CheckA)) OrElse (_isPaused AndAlso Not EntityCheck.Check(DirectCast(Anchor, GTA.Entity), DirectCast(AnimDict, String), DirectCast(AnimName, String), _elapsedSeconds, EntityCheck.CheckB)) Then
                        ' Targets passing CheckC or CheckD get the effect on GrabBone, and CheckC
                        ' targets also get a second spawn on bone 18905. Every other target gets a
                        ' different effect pair on bone 39317.
                        If EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckC) OrElse EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckD) Then
                            EffectTrigger.Play(-1, HashLookup.GetString(45520, HashLookup.Table), DirectCast(Target, GTA.Entity), "", EffectTrigger.Op)
                            EffectSpawner2.Spawn(DirectCast(Anchor, GTA.Entity), CInt(GrabBone), HashLookup.GetString(48274, HashLookup.Table), HashLookup.GetString(12618, HashLookup.Table), New GTA.Math.Vector3(), New GTA.Math.Vector3(), 1.0, 1.0, EffectSpawner2.Op)
                            If EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckC) Then
                                EffectSpawner2.Spawn(DirectCast(Anchor, GTA.Entity), 18905, HashLookup.GetString(48274, HashLookup.Table), HashLookup.GetString(12618, HashLookup.Table), New GTA.Math.Vector3(), New GTA.Math.Vector3(), 1.0, 1.0, EffectSpawner2.Op)
                            End If
                        Else
                            EffectTrigger.Play(-1, HashLookup.GetString(45594, HashLookup.Table), DirectCast(Target, GTA.Entity), HashLookup.GetString(45626, HashLookup.Table), EffectTrigger.Op)
                            EffectSpawner2.Spawn(DirectCast(Target, GTA.Entity), 39317, HashLookup.GetString(48302, HashLookup.Table), HashLookup.GetString(48352, HashLookup.Table), VectorFactory.Create(VectorFactory.VectorA), VectorFactory.Create(VectorFactory.VectorA), 1.0, 1.0, EffectSpawner2.Op)
                        End If

                        If ModelFilter.Matches(ModelLoader2.GetModel(Target, ModelLoader2.Op), ModelFilter.FilterB) OrElse ModelFilter.Matches(ModelLoader2.GetModel(Target, ModelLoader2.Op), ModelFilter.FilterA) Then
                            ' Each occupant gets its own Try, so a failing occupant neither stops
                            ' the rest nor reaches the outer catch. The Wait(0) between the native
                            ' call and the ragdoll hands control back before the ragdoll is
                            ' applied.
                            For Each occupant As GTA.Ped In VehicleOccupants.GetPeds(DirectCast(Target, GTA.Vehicle), VehicleOccupants.Op)
                                Try
                                    If EntityChecks.Check(occupant, EntityChecks.CheckA) Then
                                        NativeInvoker.Invoke(CType(15266022280670526978UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(occupant, NativeArgs.Op), EntityArgs.Convert(DirectCast(Target, GTA.Entity), EntityArgs.Op), ArgValues.FromInt(16, ArgValues.Op)}, NativeInvoker.Op)
                                        Delays.Wait(0, Delays.Op)
                                        PedRagdoll.Apply(occupant, 1000, 1000, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.Op)
                                    End If
                                Catch occupantError As Exception
                                End Try
                            Next
                        End If

                        ' VectorD is applied to Target through OpC. Then the clock restarts and
                        ' the next call enters stage 3.
                        EntityActions.Apply(Target, VectorFactory.Create(VectorFactory.VectorD), EntityActions.OpC)
                        StartTime = Clock.Read(Clock.Source)
                        ActiveIndex = 3
                    End If

                ElseIf ActiveIndex = 3 Then
                    ' Finish: waits until the clip fails the check at _blendInDelay, using the
                    ' same CheckA/CheckB choice as stage 2, or until IsLocked2 is set. IsLocked2
                    ' is cleared so it does not force later stages.
                    If IsLocked2 OrElse (Not _isPaused AndAlso Not EntityCheck.Check(DirectCast(Anchor, GTA.Entity), DirectCast(AnimDict, String), DirectCast(AnimName, String), _blendInDelay, EntityCheck.CheckA)) OrElse (_isPaused AndAlso Not EntityCheck.Check(DirectCast(Anchor, GTA.Entity), DirectCast(AnimDict, String), DirectCast(AnimName, String), _blendInDelay, EntityCheck.CheckB)) Then
                        IsLocked2 = False
                        AnimationStarter.Start(BoneLookup.Get(Anchor, BoneLookup.Op), DirectCast(AnimDict, String), DirectCast(AnimName, String), AnimationStarter.Op)
                        If EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckB) Then
                            AnimationPlayer2.Run(BoneLookup.Get(DirectCast(Target, GTA.Ped), BoneLookup.Op), AnimationPlayer2.OpB)
                        End If
                        ' LastCheckTime is stamped at the moment Target is seized.
                        LastCheckTime = Clock.Read(Clock.Source)
                        EntityCleanup.Run(Target, EntityCleanup.Op)
                        EntityMarker.Mark(Target, EntityMarker.Op)

                        ' IsBusy copies IsLocked into Handle and runs StepF on it. It takes
                        ' precedence over IsSwitching, which runs StepG on Actor instead.
                        If IsBusy Then
                            ' The cast throws if Handle is not a GrabController2, and the outer
                            ' catch then resets the grab.
                            DirectCast(Handle, GrabController2).IsLocked = IsLocked
                            ControllerSetup.Apply(Handle, ControllerSetup.StepF)
                        ElseIf IsSwitching Then
                            ControllerSetup.Apply(Actor, ControllerSetup.StepG)
                        End If

                        ' Invoke is called first with False and, if that branch is not taken,
                        ' again with True. StepB runs only when the first call fails and Handle
                        ' also fails CheckD.
                        If Not ScriptInvoker2.Invoke(Actor, False, ScriptInvoker2.Op) AndAlso Not PedQuery.Check(Handle, PedQuery.CheckD) Then
                            ControllerSetup.Apply(Me, ControllerSetup.StepB)
                        ElseIf ScriptInvoker2.Invoke(Actor, True, ScriptInvoker2.Op) Then
                            DirectCast(Actor, GrabAnimator).IsGrabActive = True
                            ControllerSetup.Apply(Actor, ControllerSetup.StepH)
                        End If

                        IsAlerted = True
                        EntityLink.Apply(DirectCast(Target, GTA.Entity), DirectCast(Anchor, GTA.Entity), True, EntityLink.Op)
                        ' Without CanAttack, a target that fails DeadCheck ends the grab here, before
                        ' ActiveIndex becomes 4, so stage 4 is never reached.
                        If Not PedQuery.Check(Target, PedQuery.DeadCheck) Then
                            If Not CanAttack Then
                                ControllerSetup.Apply(Me, ControllerSetup.StepC)
                                Return
                            End If
                        End If
                        ' Entering stage 4 stamps _endedAt. The next call begins the hold.
                        EntityActions.Apply(Anchor, VectorFactory.Create(VectorFactory.VectorC), EntityActions.OpA)
                        ActiveIndex = 4
                        _endedAt = Clock.Read(Clock.Source)
                    ElseIf EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckA) Then
                        ' While the clip has not reached _blendInDelay, Target is moved each call
                        ' by the gap between its position and a point 1.9 along Anchor's forward
                        ' vector from GrabBone, offset by 2.2×VectorD.
                        Dim forward As GTA.Math.Vector3 = VectorMath.Apply(EntityPosition.Read(Anchor, EntityPosition.PositionC), VectorMath.OpB)
                        EntityActions.Apply(Target, VectorOps.Combine(VectorOps.Combine(VectorOps.Combine(BoneReader.Read(Anchor, GrabBone, BoneReader.Op), FloatMath.Scale(forward, 1.9F, FloatMath.Op), VectorOps.OpA), FloatMath.Scale(VectorFactory.Create(VectorFactory.VectorD), 2.2F, FloatMath.Op), VectorOps.OpA), EntityPosition.Read(Target, EntityPosition.PositionA), VectorOps.OpB), EntityActions.OpA)
                    End If

                ElseIf ActiveIndex = 4 Then
                    ' Hold stage. A Mode of 255 skips the hotkey bind.
                    If Mode <> 255 Then
                        HotkeyBinder.Bind(Target, Mode, HotkeyBinder.OpB)
                    End If
                    If Not ObjectChecks.Check(Target, ObjectChecks.Op) Then
                        AnimationControl.Set(Target, True, AnimationControl.OpB)
                    End If

                    currentTime = Clock.Read(Clock.Source)
                    elapsed = TimeMath.Compute(currentTime, LastHit, TimeMath.Source)
                    ' A hit less than 200 ago, measured from LastHit, counts as recent.
                    Dim recentlyHit As Boolean = TimeSpanMath.Total(elapsed, TimeSpanMath.Source) < 200.0
                    position = EntityPosition.Read(Anchor, EntityPosition.PositionB)
                    ' Suppressed needs Anchor's PositionB to be longer than 4 and Anchor to have
                    ' neither Armed nor HasWeapon, or a recent hit.
                    Suppressed = (VectorDistance2.Length(position, VectorDistance2.Op) > 4.0F AndAlso Not Armed AndAlso Not HasWeapon) OrElse recentlyHit

                    ' Clip selection runs only while Me fails ActiveReaction. Among those ticks,
                    ' Actor's invoke takes priority and Handle must pass CheckD.
                    If Not PedQuery.Check(Me, PedQuery.ActiveReaction) Then
                        If ScriptInvoker2.Invoke(Actor, True, ScriptInvoker2.Op) Then
                            ControllerSetup.Apply(Actor, ControllerSetup.StepH)
                        ElseIf Not PedQuery.Check(Handle, PedQuery.CheckD) Then
                            If Suppressed OrElse recentlyHit Then
                                ' While suppressed, the hold clip becomes this fixed pair. It is
                                ' emptied for CheckB targets, or for a recent hit while Anchor is
                                ' armed, and an empty dict stops the clip replay further down.
                                Dim clipDict As String = HashLookup.GetString(16040, HashLookup.Table)
                                Dim clipName As String = HashLookup.GetString(48378, HashLookup.Table)
                                If EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckB) OrElse (recentlyHit AndAlso (Armed OrElse HasWeapon)) Then
                                    clipDict = ""
                                    clipName = ""
                                End If
                                ' A change of clip stops the old one with a 1.5 blend, marks the
                                ' grab alerted and runs StepB before the new pair is stored.
                                If DirectCast(AnimClip, String) <> clipName OrElse DirectCast(AnimClipDict, String) <> clipDict Then
                                    AnimationPlayer.Stop(DirectCast(Anchor, GTA.Ped), DirectCast(AnimClipDict, String), DirectCast(AnimClip, String), 1.5, AnimationPlayer.Op)
                                    IsAlerted = True
                                    ControllerSetup.Apply(Me, ControllerSetup.StepB)
                                End If
                                AnimClipDict = clipDict
                                AnimClip = clipName
                            Else
                                ' The current pair is saved before StepA runs, so a clip that
                                ' StepA replaces can still be stopped by its old names.
                                Dim previousDict As String = DirectCast(AnimClipDict, String)
                                Dim previousClip As String = DirectCast(AnimClip, String)
                                ControllerSetup.Apply(Me, ControllerSetup.StepA)
                                If DirectCast(AnimClip, String) <> previousClip OrElse DirectCast(AnimClipDict, String) <> previousDict Then
                                    AnimationPlayer.Stop(DirectCast(Anchor, GTA.Ped), previousDict, previousClip, 1.5, AnimationPlayer.Op)
                                    IsAlerted = True
                                    ControllerSetup.Apply(Me, ControllerSetup.StepB)
                                End If
                            End If

                            ' Plays the reaction clip on Target only if it is not already running,
                            ' so it starts once rather than restarting every tick.
                            If Interrupted AndAlso EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckB) AndAlso State = 0 AndAlso IsInterruptible Then
                                If Not EntityCheck.Check(DirectCast(Target, GTA.Entity), HashLookup.GetString(12994, HashLookup.Table), HashLookup.GetString(48136, HashLookup.Table), 1.0, EntityCheck.CheckA) Then
                                    PedAnimator.Play(DirectCast(Target, GTA.Ped), HashLookup.GetString(12994, HashLookup.Table), HashLookup.GetString(48136, HashLookup.Table), 8.0, CType(9, Game.Animation.animFlags), False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.Op)
                                End If
                            End If

                            Dim idleDict As String = HashLookup.GetString(12994, HashLookup.Table)
                            Dim idleName As String = HashLookup.GetString(48406, HashLookup.Table)
                            Dim idleFlags As Game.Animation.animFlags = CType(9, Game.Animation.animFlags)
                            currentTime = Clock.Read(Clock.Source)
                            elapsed = TimeMath.Compute(currentTime, LastSeen, TimeMath.Source)
                            ' While Anchor was seen within 200, measured from LastSeen, the idle
                            ' clip is started if missing. Otherwise it is advanced by 0.05 ×
                            ' BlendRatio, since blendSpeed is fixed and never equals 1.
                            If TimeSpanMath.Total(elapsed, TimeSpanMath.Source) < 200.0 Then
                                Dim blendSpeed As Double = 0.05
                                Dim playbackRate As Double = 0.899
                                If Not ActionRunner.Check(Me, ActionRunner.Op) Then
                                    If Not EntityCheck.Check(DirectCast(Anchor, GTA.Entity), idleDict, idleName, 1.0, EntityCheck.CheckA) Then
                                        PedAnimator.Play(DirectCast(Anchor, GTA.Ped), idleDict, idleName, 3.0, idleFlags, False, 1.0, playbackRate, True, "", -8.0, -1, False, PedAnimator.Op)
                                        _wasDamaged = True
                                        _wasInterrupted = True
                                    ElseIf blendSpeed <> 1.0 Then
                                        EntityAnimator.Apply(DirectCast(Anchor, GTA.Entity), idleDict, idleName, blendSpeed * BlendRatio, EntityAnimator.OpA)
                                    End If
                                End If
                            ElseIf _wasDamaged Then
                                _wasDamaged = False
                                AnimationPlayer.Stop(DirectCast(Anchor, GTA.Ped), idleDict, idleName, 1.5, AnimationPlayer.Op)
                            End If

                            If (IsFleeing OrElse Not EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckB)) AndAlso Not ActionRunner.Check(Me, ActionRunner.Op) Then
                                ' An empty AnimClipDict or a nonzero State disables the hold clip.
                                ' When the clip is already playing and Duration is not -1, the
                                ' time is first set to 0.001 through OpA and then Duration is
                                ' applied through OpB.
                                If DirectCast(AnimClipDict, String) <> "" AndAlso State = 0 Then
                                    If Not EntityCheck.Check(DirectCast(Anchor, GTA.Entity), DirectCast(AnimClipDict, String), DirectCast(AnimClip, String), 1.0, EntityCheck.CheckA) Then
                                        PedAnimator.Play(DirectCast(Anchor, GTA.Ped), DirectCast(AnimClipDict, String), DirectCast(AnimClip, String), 8.0, CType(57, Game.Animation.animFlags), False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.Op)
                                        _wasInterrupted = True
                                    ElseIf Duration <> -1.0 Then
                                        EntityAnimator.Apply(DirectCast(Anchor, GTA.Entity), DirectCast(AnimClipDict, String), DirectCast(AnimClip, String), 0.001, EntityAnimator.OpA)
                                        EntityAnimator.Apply(DirectCast(Anchor, GTA.Entity), DirectCast(AnimClipDict, String), DirectCast(AnimClip, String), Duration, EntityAnimator.OpB)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Three cases decide expiry. A target passing DeadCheck never expires. If Handle
                    ' fails CheckD, the grab expires at once. Otherwise it expires once more than
                    ' 1000 has passed since Handle's LastGrabTime.
                    Dim expired As Boolean
                    If PedQuery.Check(Target, PedQuery.DeadCheck) Then
                        expired = False
                    ElseIf Not PedQuery.Check(Handle, PedQuery.CheckD) Then
                        expired = True
                    Else
                        currentTime = Clock.Read(Clock.Source)
                        elapsed = TimeMath.Compute(currentTime, DirectCast(Handle, GrabController2).LastGrabTime, TimeMath.Source)
                        expired = TimeSpanMath.Total(elapsed, TimeSpanMath.Source) > 1000.0
                    End If

                    ' Expiry without CanAttack ends the grab through StepC.
                    If expired Then
                        If Not CanAttack Then
                            ControllerSetup.Apply(Me, ControllerSetup.StepC)
                            Return
                        End If
                        If State = 0 Then
                            IsAlerted = True
                            ' Index counts expired ticks. On every 50th, such as 50 or 100, a
                            ' CheckB target that passes the action test is released and ragdolled,
                            ' and the tick returns early.
                            Index += 1
                            If Index Mod 50 = 0 AndAlso EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckB) AndAlso (Not ActionCheck.Check(Target, ActionCheck.Op) OrElse EntityKeys.GetValue(Target, EntityKeys.Op) < 0) Then
                                EntityCleanup.Run(Target, EntityCleanup.Op)
                                NativeInvoker.Invoke(CType(10199190270953494990UL, GTA.Native.Hash), New GTA.Native.InputArgument() {EntityArgs.Convert(DirectCast(Target, GTA.Entity), EntityArgs.Op)}, NativeInvoker.Op)
                                NativeInvoker.Invoke(CType(8195582117541601333UL, GTA.Native.Hash), New GTA.Native.InputArgument() {EntityArgs.Convert(DirectCast(Target, GTA.Entity), EntityArgs.Op)}, NativeInvoker.Op)
                                AnimationPlayer2.Run(BoneLookup.Get(DirectCast(Target, GTA.Ped), BoneLookup.Op), AnimationPlayer2.OpB)
                                PedRagdoll.Apply(DirectCast(Target, GTA.Ped), 1000, 1000, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.Op)
                                HotkeyBinder.Bind(Target, -1, HotkeyBinder.OpA)
                                AnimationPlayer2.Run(DirectCast(Target, GTA.Ped), AnimationPlayer2.OpA)
                                LastCheckTime = Clock.Read(Clock.Source)
                                Return
                            End If

                            If Not ScriptInvoker2.Invoke(Actor, True, ScriptInvoker2.Op) AndAlso Not PedQuery.Check(Handle, PedQuery.CheckD) Then
                                ControllerSetup.Apply(Me, ControllerSetup.StepB)
                            ElseIf ScriptInvoker2.Invoke(Actor, True, ScriptInvoker2.Op) Then
                                ControllerSetup.Apply(Actor, ControllerSetup.StepH)
                            End If

                            ' The release check at 200 comes first, so when it fires the reset
                            ' needs Index to reach 201. The reset sets Index back to 0 and hands
                            ' off to ControllerReset.
                            If Index > 200 Then
                                Index = 0
                                ControllerReset.Run(Me, True, True, True, False, False, ControllerReset.Op)
                                Return
                            End If
                        End If
                    ElseIf IsSeen Then
                        EntityStateSetter.Set(DirectCast(Target, GTA.Entity), True, True, EntityStateSetter.Op)
                    End If
                End If

                EntityLink.Apply(DirectCast(Target, GTA.Entity), DirectCast(Anchor, GTA.Entity), True, EntityLink.Op)
                ' In stages 3 and 4, a CheckB target is ragdolled with -1 durations whenever
                ' Handle fails CheckD.
                If ActiveIndex > 2 AndAlso Not PedQuery.Check(Handle, PedQuery.CheckD) Then
                    If EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckB) Then
                        PedRagdoll.Apply(DirectCast(Target, GTA.Ped), -1, -1, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.Op)
                    End If
                End If
            Catch ex As Exception
                ' A stage value of -1 matches no branch, so later ticks do no stage work. The
                ' nested Try keeps cleanup errors from escaping, and Target is cleared either way.
                ActiveIndex = -1
                Try
                    If EntityChecks.Check(DirectCast(Target, GTA.Entity), EntityChecks.CheckA) Then
                        EntityCleanup.Run(Target, EntityCleanup.Op)
                        EntityMarker.Mark(Target, EntityMarker.Op)
                    End If
                Catch cleanupError As Exception
                End Try
                Target = Nothing
            End Try
        End Sub
    End Class
End Namespace
