' Runs one tick of a chase behaviour that moves a ped through a numbered Level state machine: a
' grab-and-throw sequence (1 to 12), a timed animation sequence (30 to 35) and a move-or-follow
' handoff (50 to 51). Each tick first checks the target and services the pending BlipRecord, then
' advances Level. It then slows the released entity for up to 10 seconds and pulses particle
' effects on _pendingTask, which fade over 10 seconds. Every phase is timed against wall-clock
' stamps (_lastUpdate, _timeoutAt, _cooldownEnd, _fallStart, _deadline), so the order in which
' those stamps are reset decides how long each step lasts.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Friend Class ChaseBehavior
                Inherits StateBase

                ''' <summary>
                ''' Keeps the JIT from inlining this override into its callers.
                ''' </summary>
                <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
                Public Overrides Sub UpdateTarget()
                    Dim currentTime As DateTime
                    Dim elapsed As TimeSpan
                    Dim effectOrigin As GTA.Math.Vector3
                    Dim throwDirection As GTA.Math.Vector3
                    Dim velocity As GTA.Math.Vector3
                    Dim fadeFactor As Double
                    Dim interval As Integer
                    Dim elapsedMs As Double
                    Dim effectOffset As GTA.Math.Vector3

                    ' Runs before the target check, so it happens on every tick, including the
                    ' tick on which the behaviour ends.
                    Holder12.Invoke(Me, Holder12.Holder12Slot18)
                    ' Re-reads the target from the context on every tick, so all later steps in
                    ' this call act on the current target.
                    _targetEntity = DirectCast(Context, PedContext).Target
                    ' An early return here skips everything below, including the velocity decay
                    ' and particle pulses, which otherwise run even when Level is 0.
                    If PedQuery.Invoke(_targetEntity, PedQuery.FirstQuery) OrElse Not ActionCheck.Invoke(_targetEntity, ActionCheck.CheckSlot) Then
                        Dispatcher.Invoke(Me, True, Dispatcher.EndSlot)
                        Return
                    End If

                    ' The pending flag is cleared as soon as it is seen, so one request gives at
                    ' most one burst. A request that arrives within 50 ms of the last burst is
                    ' consumed without spawning anything.
                    If _backup IsNot Nothing AndAlso Not DirectCast(_backup, Game.Animation.BlipRecord).IsFinished Then
                        If DirectCast(_backup, Game.Animation.BlipRecord).IsPending Then
                            DirectCast(_backup, Game.Animation.BlipRecord).IsPending = False
                            If _entity IsNot Nothing AndAlso EntityChecker.Invoke(DirectCast(_entity, Game.Animation.EntityHolder).HeldEntity, EntityChecker.ExistsSlot) Then
                                currentTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                                elapsed = TimeMath.Invoke(currentTime, _timeoutAt, TimeMath.SubtractSlot)
                                ' Throttles bursts to one per 50 ms measured from _timeoutAt. The
                                ' stamp moves only when this threshold passes, even if the model
                                ' load below then fails.
                                If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 50.0 Then
                                    _timeoutAt = ClockHelper.Invoke(ClockHelper.NowSlot)
                                    If ModelLoader.Invoke(ModelLoader.LoadSlot) Then
                                        effectOrigin = PositionReader.Invoke(DirectCast(_entity, Game.Animation.EntityHolder).HeldEntity, PositionReader.PositionSlot)
                                        ' Spawns three effects at the same point taken from the
                                        ' held entity. The first two share their names and differ
                                        ' only by a mirrored -90/+90 X rotation. The third uses a
                                        ' different first name at +90.
                                        ExplosionSpawner.Invoke(Game.Animation.EffectAnchor, TextTable.Invoke(96062, TextTable.TextSlot), TextTable.Invoke(20754, TextTable.TextSlot), VectorMath.Invoke(effectOrigin, VectorMath.SecondSlot), New GTA.Math.Vector3(-90.0F, 0.0F, 0.0F), 1.0, 1.0, ExplosionSpawner.SpawnSlot)
                                        ExplosionSpawner.Invoke(Game.Animation.EffectAnchor, TextTable.Invoke(96062, TextTable.TextSlot), TextTable.Invoke(20754, TextTable.TextSlot), VectorMath.Invoke(effectOrigin, VectorMath.SecondSlot), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, ExplosionSpawner.SpawnSlot)
                                        ExplosionSpawner.Invoke(Game.Animation.EffectAnchor, TextTable.Invoke(54590, TextTable.TextSlot), TextTable.Invoke(20754, TextTable.TextSlot), VectorMath.Invoke(effectOrigin, VectorMath.SecondSlot), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, ExplosionSpawner.SpawnSlot)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Level 0 leaves the state machine idle; only the decay, particle and
                    ' cleanup-flag sections below run.
                    If Level > 0 Then
                        ' A held entity that fails the ExistsSlot test ends the behaviour only
                        ' below Level 30. The 30 to 35 and 50 to 51 sequences keep running without
                        ' it.
                        If Not EntityChecker.Invoke(HeldEntity, EntityChecker.ExistsSlot) AndAlso Level < 30 Then
                            Dispatcher.Invoke(Me, False, Dispatcher.EndSlot)
                            Return
                        End If

                        ' A shared watchdog for every Level from 2 up: every Level change stamps
                        ' _lastUpdate, so each phase has 2000 ms before the behaviour ends with
                        ' True. Level 51 ends itself at 1000 ms, before this can fire.
                        If Level > 1 Then
                            currentTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                            elapsed = TimeMath.Invoke(currentTime, _lastUpdate, TimeMath.SubtractSlot)
                            If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 2000.0 Then
                                Dispatcher.Invoke(Me, True, Dispatcher.EndSlot)
                                Return
                            End If
                            ' For Levels 2 to 4 when not blocked, the context is steered along the
                            ' offset between the Holder24 point (False variant) and the target.
                            ' The target's velocity is also set toward the other Holder24 point
                            ' unless EntityFilter objects.
                            If Level < 5 AndAlso Not _isBlocked Then
                                PedEffects.Invoke(Context, VectorMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_targetEntity, PositionReader.PositionSlot), VectorOps.SubtractSlot), VectorMath.FirstSlot), False, 10.0, PedEffects.ApplySlot)
                                If Not EntityFilter.Invoke(HeldEntity, _targetEntity, EntityFilter.CheckSlot) Then
                                    ' The velocity is the point-minus-target difference times 10,
                                    ' so a gap of 0.3 units along one axis becomes a speed of 3
                                    ' units.
                                    EntityActions.Invoke(_targetEntity, FloatMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_targetEntity, PositionReader.PositionSlot), VectorOps.SubtractSlot), 10.0F, FloatMath.MultiplySlot), EntityActions.SetVelocitySlot)
                                End If
                            End If
                            DirectCast(Context, PedContext).IsBlended = True
                            ' Level is at least 2 inside this block, so this always assigns False.
                            DirectCast(Context, PedContext).IsCalm = Level < 2
                            ' Outside Levels 34 and 35, climb rate, height above ground and
                            ' descent rate each lose 5% per tick. After 20 ticks about 36% remains
                            ' (0.95^20 ≈ 0.358).
                            If Level < 34 OrElse Level > 35 Then
                                DirectCast(Context, PedContext).IsAutoLevel = True
                                DirectCast(Context, PedContext).ClimbRate *= 0.95
                                DirectCast(Context, PedContext).HeightAboveGround *= 0.95
                                DirectCast(Context, PedContext).DescentRate *= 0.95
                            End If
                        End If

                        ' These two calls run on every tick for every non-zero Level that did not
                        ' return above, whatever the branch below.
                        EntityFlags.Invoke(HeldEntity, EntityFlags.FlagSlot)
                        DataSwitch.Invoke(DirectCast(Context, PedContext).Data, True, 5.0, DataSwitch.SetSlot)

                        ' Level 1 recomputes _retreatPoint on every tick from the offset between
                        ' the Holder24 point and the target position.
                        If Level = 1 Then
                            _retreatPoint = VectorMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_targetEntity, PositionReader.PositionSlot), VectorOps.SubtractSlot), VectorMath.FirstSlot)
                            If Not EntityChecker.Invoke(HeldEntity, EntityChecker.StateSlot) AndAlso ActionCheck.Invoke(HeldEntity, ActionCheck.CheckSlot) Then
                                AnimationControl.Invoke(HeldEntity, False, AnimationControl.ToggleSlot)
                            End If
                            ' Non-existence already ended the behaviour above, since Level 1 is
                            ' below 30. So in practice the else branch is taken once the
                            ' NativeVisibility check with 2.0 passes.
                            If Not NativeVisibility.Invoke(Context, HeldEntity, 2.0, NativeVisibility.CheckSlot) AndAlso EntityChecker.Invoke(HeldEntity, EntityChecker.ExistsSlot) Then
                                ' Until then Holder19 is called on every tick, and a False result
                                ' ends the behaviour with True.
                                If Not Holder19.Invoke(Context, Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), HeldEntity, 80, 1.0, True, Holder19.Holder19Slot01) Then
                                    Dispatcher.Invoke(Me, True, Dispatcher.EndSlot)
                                    Return
                                End If
                            Else
                                Level = 2
                                ' Offset is the BoneOps result for the target position, scaled by
                                ' 1.15.
                                Offset = FloatMath.Invoke(BoneOps.Invoke(HeldEntity, PositionReader.Invoke(_targetEntity, PositionReader.PositionSlot), BoneOps.FirstSlot), 1.15F, FloatMath.MultiplySlot)
                                Holder12.Invoke(Context, Holder12.Holder12Slot07)
                                Holder25.Invoke(Me, HeldEntity, Game.Animation.TPainType.pain_long, Holder25.Holder25Slot01)
                                ' _isBlocked later picks which Holder12 slot runs at Levels 2 to
                                ' 9, and whether the Level 2 to 4 push happens. Example: target Z
                                ' 10.5 against a Spine3 Z of 10.2 gives 0.3 > 0.2, so the state is
                                ' blocked.
                                If DirectCast(Context, PedContext).IsActive2 AndAlso Not EntityChecker.Invoke(HeldEntity, EntityChecker.StateSlot) Then
                                    _isBlocked = False
                                Else
                                    _isBlocked = PositionReader.Invoke(_targetEntity, PositionReader.PositionSlot).Z - BoneReader.Invoke(HeldEntity, GTA.Bone.SKEL_Spine3, BoneReader.BonePositionSlot).Z > 0.2
                                End If
                                ' Detaches the held entity and gives it the target's velocity,
                                ' then stamps _lastUpdate, which starts the 2000 ms watchdog for
                                ' Level 2.
                                EntityCleanup.Invoke(HeldEntity, EntityCleanup.DetachSlot)
                                EntityActions.Invoke(HeldEntity, PositionReader.Invoke(_targetEntity, PositionReader.VelocitySlot), EntityActions.SetVelocitySlot)
                                _lastUpdate = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf Level > 1 AndAlso Level < 10 Then
                            ' Nothing in this method moves Level out of 2 to 9. Leaving these
                            ' Levels relies on the Holder12 calls or on the 2000 ms watchdog.
                            If Not _isBlocked Then
                                Holder12.Invoke(Me, Holder12.Holder12Slot19)
                            Else
                                Holder12.Invoke(Me, Holder12.Holder12Slot20)
                            End If

                        ElseIf Level = 10 Then
                            ' Keeps requesting the animation until the check reports it playing,
                            ' then advances on that tick. The flags fall back to unk2_air unless
                            ' IsActive2 is set.
                            If Not EntityCheck.Invoke(_targetEntity, TextTable.Invoke(14694, TextTable.TextSlot), TextTable.Invoke(96300, TextTable.TextSlot), 1.0, EntityCheck.IsPlayingAnimSlot) Then
                                Dim liftFlags As Game.Animation.animFlags = Game.Animation.animFlags.unk2_air
                                If DirectCast(Context, PedContext).IsActive2 Then
                                    liftFlags = Game.Animation.animFlags.UpperBodyOnly Or Game.Animation.animFlags.AllowRotation
                                End If
                                PedAnimator.Invoke(_targetEntity, TextTable.Invoke(14694, TextTable.TextSlot), TextTable.Invoke(96300, TextTable.TextSlot), 4.0, liftFlags, False, 1.0, 0.29, True, "", -8.0, -1, False, PedAnimator.PlaySlot)
                            Else
                                Level = 11
                                EntityAnimator.Invoke(_targetEntity, TextTable.Invoke(14694, TextTable.TextSlot), TextTable.Invoke(96300, TextTable.TextSlot), 1.2, EntityAnimator.SetSpeedSlot)
                                _lastUpdate = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf Level = 11 Then
                            ' The fourth EntityCheck argument differs per call (1.0 here when
                            ' starting, 0.3166... now). Level 12 is entered once this check fails.
                            ' This step dereferences both _pendingTarget and _entity, so both must
                            ' be set when Level 11 is reached.
                            If Not EntityCheck.Invoke(_targetEntity, TextTable.Invoke(14694, TextTable.TextSlot), TextTable.Invoke(96300, TextTable.TextSlot), 0.316659958347678, EntityCheck.IsPlayingAnimSlot) Then
                                Level = 12
                                CollisionHelper.Invoke(DirectCast(_pendingTarget, Game.Animation.EntityHolder).HeldEntity, DirectCast(_entity, Game.Animation.EntityHolder).HeldEntity, 0, CollisionHelper.SetSlot)
                                EntityCleanup.Invoke(DirectCast(_entity, Game.Animation.EntityHolder).HeldEntity, EntityCleanup.DetachSlot)
                                ' The throw direction comes from the target's heading. It is
                                ' passed scaled by 10 to AttachmentFactory (with 250 and
                                ' SKEL_ROOT) and scaled by 5 to Drawer.
                                throwDirection = GeometryHelper.Invoke(HeadingGetter.Invoke(_targetEntity, HeadingGetter.DirectionSlot), GeometryHelper.ShapeSlot)
                                AttachmentFactory.Invoke(DirectCast(_entity, Game.Animation.EntityHolder).HeldEntity, FloatMath.Invoke(throwDirection, 10.0F, FloatMath.MultiplySlot), 250, GTA.Bone.SKEL_ROOT, "", AttachmentFactory.CreateSlot)
                                Drawer.Invoke(DirectCast(_entity, Game.Animation.EntityHolder).HeldEntity, FloatMath.Invoke(throwDirection, 5.0F, FloatMath.MultiplySlot), VectorOps.Invoke(VectorFactory.Invoke(VectorFactory.FirstSlot), VectorFactory.Invoke(VectorFactory.SecondSlot), VectorOps.CombineSlot), Drawer.DrawSlot)
                                ' Sets up the velocity decay below on the released entity.
                                ' Clearing _pendingTarget and _entity means the top-of-method
                                ' burst and later releases no longer see them.
                                _isAlerted = True
                                _vehicleRef = DirectCast(_entity, Game.Animation.EntityHolder).HeldEntity
                                _cooldownEnd = ClockHelper.Invoke(ClockHelper.NowSlot)
                                _pendingTarget = Nothing
                                _entity = Nothing
                                _lastUpdate = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf Level = 12 Then
                            ' The threshold 0.3366... is 0.02 above Level 11's 0.3166.... This
                            ' Dispatcher call does not return, so the rest of this tick still
                            ' runs.
                            If Not EntityCheck.Invoke(_targetEntity, TextTable.Invoke(14694, TextTable.TextSlot), TextTable.Invoke(96300, TextTable.TextSlot), 0.336659958347678, EntityCheck.IsPlayingAnimSlot) Then
                                Dispatcher.Invoke(Me, False, Dispatcher.EndSlot)
                            End If

                        ElseIf Level = 30 Then
                            ' With IsActive2 set, the first animation is skipped and Level 31
                            ' starts on this tick.
                            Dim isReady As Boolean = DirectCast(Context, PedContext).IsActive2
                            If Not isReady Then
                                If Not EntityCheck.Invoke(_targetEntity, TextTable.Invoke(14764, TextTable.TextSlot), TextTable.Invoke(50920, TextTable.TextSlot), 1.0, EntityCheck.IsPlayingAnimSlot) Then
                                    PedAnimator.Invoke(_targetEntity, TextTable.Invoke(14764, TextTable.TextSlot), TextTable.Invoke(50920, TextTable.TextSlot), 2.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.461120465993881, True, "", -8.0, -1, False, PedAnimator.PlaySlot)
                                Else
                                    EntityAnimator.Invoke(_targetEntity, TextTable.Invoke(14764, TextTable.TextSlot), TextTable.Invoke(50920, TextTable.TextSlot), 1.0, EntityAnimator.SetSpeedSlot)
                                    isReady = True
                                End If
                            End If
                            If isReady Then
                                Level = 31
                                ' Slows a different animation pair to speed 0.1 when entering
                                ' Level 31.
                                EntityAnimator.Invoke(_targetEntity, TextTable.Invoke(96346, TextTable.TextSlot), TextTable.Invoke(96406, TextTable.TextSlot), 0.1, EntityAnimator.SetSpeedSlot)
                                _lastUpdate = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf Level = 31 Then
                            ' Starts the animation at phase 0.1686... with speed 4.0. Once it is
                            ' playing, it is slowed to 0.02, which holds it near that phase for
                            ' Level 32.
                            If Not EntityCheck.Invoke(_targetEntity, TextTable.Invoke(14074, TextTable.TextSlot), TextTable.Invoke(96444, TextTable.TextSlot), 1.0, EntityCheck.IsPlayingAnimSlot) Then
                                PedAnimator.Invoke(_targetEntity, TextTable.Invoke(14074, TextTable.TextSlot), TextTable.Invoke(96444, TextTable.TextSlot), 2.0, Game.Animation.animFlags.UpperBodyOnly Or Game.Animation.animFlags.AllowRotation, False, 4.0, 0.168617828786373, True, "", -8.0, -1, False, PedAnimator.PlaySlot)
                            Else
                                Level = 32
                                EntityAnimator.Invoke(_targetEntity, TextTable.Invoke(14074, TextTable.TextSlot), TextTable.Invoke(96444, TextTable.TextSlot), 0.02, EntityAnimator.SetSpeedSlot)
                                _lastUpdate = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf Level = 32 Then
                            ' Applies the 1000 impact on every tick of Level 32.
                            ImpactHelper.Invoke(BoneLookup.Invoke(_targetEntity, BoneLookup.LookupSlot), BoneOps.Invoke(_targetEntity, VectorFactory.Invoke(VectorFactory.ThirdSlot), BoneOps.SecondSlot), 1000, ImpactHelper.ApplySlot)
                            currentTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                            elapsed = TimeMath.Invoke(currentTime, _lastUpdate, TimeMath.SubtractSlot)
                            ' For the first 800 ms the phase is pinned at 0.1686... plus a small
                            ' jitter, then normal speed resumes. A Chance value of 0.5 gives
                            ' 0.168617... + 0.0001 = 0.168717....
                            If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 800.0 Then
                                EntityAnimator.Invoke(_targetEntity, TextTable.Invoke(14074, TextTable.TextSlot), TextTable.Invoke(96444, TextTable.TextSlot), 1.0, EntityAnimator.SetSpeedSlot)
                            Else
                                EntityAnimator.Invoke(_targetEntity, TextTable.Invoke(14074, TextTable.TextSlot), TextTable.Invoke(96444, TextTable.TextSlot), 0.168617828786373 + Chance.Invoke(PedBehaviorScript.ChannelHandle, Chance.NextSlot) * 0.0002, EntityAnimator.SetTimeSlot)
                            End If
                            ' The exit threshold 0.1756... is 0.007 past the pinned phase, so
                            ' Level 33 follows once the playback has moved that far.
                            If Not EntityCheck.Invoke(_targetEntity, TextTable.Invoke(14074, TextTable.TextSlot), TextTable.Invoke(96444, TextTable.TextSlot), 0.175617828786373, EntityCheck.IsPlayingAnimSlot) Then
                                Level = 33
                                ' Three effects on bone 28422 mirror the burst at the top of the
                                ' method: the same name pairs and rotations, a 0.05 X offset, and
                                ' a scale of 0.5 on the third.
                                EffectSpawner2.Invoke(_targetEntity, 28422, TextTable.Invoke(96062, TextTable.TextSlot), TextTable.Invoke(20754, TextTable.TextSlot), New GTA.Math.Vector3(0.05F, 0.0F, 0.0F), New GTA.Math.Vector3(-90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.SpawnSlot)
                                EffectSpawner2.Invoke(_targetEntity, 28422, TextTable.Invoke(96062, TextTable.TextSlot), TextTable.Invoke(20754, TextTable.TextSlot), New GTA.Math.Vector3(0.05F, 0.0F, 0.0F), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.SpawnSlot)
                                EffectSpawner2.Invoke(_targetEntity, 28422, TextTable.Invoke(54590, TextTable.TextSlot), TextTable.Invoke(20754, TextTable.TextSlot), New GTA.Math.Vector3(0.05F, 0.0F, 0.0F), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 0.5, 1.0, EffectSpawner2.SpawnSlot)
                                ' The fourth effect is created and handed straight to EffectTimer
                                ' with the target and 1000.
                                EffectTimer.Invoke(EffectSpawner.Invoke(_targetEntity, 28422, TextTable.Invoke(96490, TextTable.TextSlot), TextTable.Invoke(20754, TextTable.TextSlot), New GTA.Math.Vector3(0.05F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 0.35, 1.0, -1, Nothing, -1.0, -1.0, True, EffectSpawner.SpawnSlot), _targetEntity, 1000, -1.0, -1.0, False, EffectTimer.ScheduleSlot)
                                BlipApi.Invoke(BlipFactory.Invoke(HashBuilder.Invoke(HashBuilder.BuildSlot), TextTable.Invoke(96522, TextTable.TextSlot), BlipFactory.CreateSlot), _targetEntity, False, 0.75, 150.0, False, False, 0.0, BlipApi.CreateSlot)
                                ' Passes False to AlertSystem for both _pendingTarget and _entity.
                                ' Then the phase is set exactly to the Level 32 exit threshold, so
                                ' Level 33 jitters from that point.
                                AlertSystem.Invoke(_pendingTarget, False, AlertSystem.SetSlot)
                                AlertSystem.Invoke(_entity, False, AlertSystem.SetSlot)
                                EntityAnimator.Invoke(_targetEntity, TextTable.Invoke(14074, TextTable.TextSlot), TextTable.Invoke(96444, TextTable.TextSlot), 0.175617828786373, EntityAnimator.SetTimeSlot)
                                _lastUpdate = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf Level = 33 Then
                            ' Holds the phase near 0.1756... with ten times the Level 32 jitter
                            ' for 600 ms, then moves to Level 34.
                            EntityAnimator.Invoke(_targetEntity, TextTable.Invoke(14074, TextTable.TextSlot), TextTable.Invoke(96444, TextTable.TextSlot), 0.175617828786373 + Chance.Invoke(PedBehaviorScript.ChannelHandle, Chance.NextSlot) * 0.002, EntityAnimator.SetTimeSlot)
                            currentTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                            elapsed = TimeMath.Invoke(currentTime, _lastUpdate, TimeMath.SubtractSlot)
                            If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 600.0 Then
                                Level = 34
                                _lastUpdate = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf Level = 34 Then
                            Dim landFlags As Game.Animation.animFlags = Game.Animation.animFlags.UpperBodyOnly Or Game.Animation.animFlags.AllowRotation
                            Dim landSpeed As Double = 2.0
                            ' Without IsActive2, 128 is added to the numeric flag value and
                            ' playback runs at speed 2. With it, the flags stay as they are and
                            ' the speed is 4.
                            If Not DirectCast(Context, PedContext).IsActive2 Then
                                landFlags = CType(landFlags + 128, Game.Animation.animFlags)
                            Else
                                landSpeed = 4.0
                            End If
                            ' Starts the animation at phase 0.0528.... Once it is playing, speed
                            ' 1.0 carries it toward the Level 35 exit near 0.8828..., a span of
                            ' about 0.83.
                            If Not EntityCheck.Invoke(_targetEntity, TextTable.Invoke(14824, TextTable.TextSlot), TextTable.Invoke(96564, TextTable.TextSlot), 1.0, EntityCheck.IsPlayingAnimSlot) Then
                                PedAnimator.Invoke(_targetEntity, TextTable.Invoke(14824, TextTable.TextSlot), TextTable.Invoke(96564, TextTable.TextSlot), landSpeed, landFlags, False, 1.0, 0.052829139381647, True, "", -8.0, -1, False, PedAnimator.PlaySlot)
                            Else
                                Level = 35
                                EntityAnimator.Invoke(_targetEntity, TextTable.Invoke(14824, TextTable.TextSlot), TextTable.Invoke(96564, TextTable.TextSlot), 1.0, EntityAnimator.SetSpeedSlot)
                                _lastUpdate = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf Level = 35 Then
                            ' Levels 34 and 35 are exempt from the 5% decay above, so climb and
                            ' height values hold while this plays.
                            If Not EntityCheck.Invoke(_targetEntity, TextTable.Invoke(14824, TextTable.TextSlot), TextTable.Invoke(96564, TextTable.TextSlot), 0.882829139381648, EntityCheck.IsPlayingAnimSlot) OrElse DirectCast(Context, PedContext).IsAlerted2 OrElse DirectCast(Context, PedContext).IsFrozen Then
                                Dispatcher.Invoke(Me, False, Dispatcher.EndSlot)
                            End If

                        ElseIf Level = 50 Then
                            ' Level 50 is a one-tick setup: it moves straight to 51 and points the
                            ' grab controller at the entity held in _entity.
                            Level = 51
                            DirectCast(Context, PedContext).IsBlended = True
                            DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Target = DirectCast(_entity, Game.Animation.EntityHolder).HeldEntity
                            If Not EntityChecker.Invoke(HeldEntity, EntityChecker.ExistsSlot) Then
                                ' Without a held entity the ped runs a move task toward
                                ' _lastPosition; otherwise it follows HeldEntity. Both use twice
                                ' the configured Inertia (1.5 gives 3.0) and a random Boolean from
                                ' Chance < 0.5.
                                MoveTaskRunner.Invoke(DirectCast(Context, PedContext).Data, _lastPosition, 2.0 * DirectCast(DirectCast(Context, PedContext).Config, PedSettings).Inertia, Chance.Invoke(PedBehaviorScript.ChannelHandle, Chance.NextSlot) < 0.5, True, MoveTaskRunner.RunSlot)
                            Else
                                FollowTaskRunner.Invoke(DirectCast(Context, PedContext).Data, HeldEntity, 2.0 * DirectCast(DirectCast(Context, PedContext).Config, PedSettings).Inertia, Chance.Invoke(PedBehaviorScript.ChannelHandle, Chance.NextSlot) < 0.5, True, 200, New GTA.Math.Vector3(), FollowTaskRunner.RunSlot)
                            End If
                            ' This record is the _backup that the top of the method services
                            ' whenever its IsPending flag is set. It is also added to the
                            ' script-wide TrackedRecords list.
                            _backup = New Game.Animation.BlipRecord(DirectCast(_entity, Game.Animation.EntityHolder).HeldEntity, _targetEntity)
                            DirectCast(_backup, Game.Animation.BlipRecord).Range = 25.0
                            DirectCast(_backup, Game.Animation.BlipRecord).Scale = 1.0
                            DirectCast(_backup, Game.Animation.BlipRecord).Rate = 0.25
                            PedBehaviorScript.TrackedRecords.Add(DirectCast(_backup, Game.Animation.BlipRecord))
                            _lastUpdate = ClockHelper.Invoke(ClockHelper.NowSlot)

                        ElseIf Level = 51 Then
                            DirectCast(Context, PedContext).IsBlended = True
                            currentTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                            elapsed = TimeMath.Invoke(currentTime, _lastUpdate, TimeMath.SubtractSlot)
                            ' Finishes after 1000 ms, or as soon as ActionRunner reports the task
                            ' no longer running. It releases _entity into the same decay used
                            ' after Level 11.
                            If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 1000.0 OrElse Not ActionRunner.Invoke(DirectCast(Context, PedContext).Data, ActionRunner.RunningSlot) Then
                                _isAlerted = True
                                _vehicleRef = DirectCast(_entity, Game.Animation.EntityHolder).HeldEntity
                                _cooldownEnd = ClockHelper.Invoke(ClockHelper.NowSlot)
                                _pendingTarget = Nothing
                                _entity = Nothing
                                Dispatcher.Invoke(Me, False, Dispatcher.EndSlot)
                            End If
                        End If

                        ' Covers Levels 3 to 29 and 36 and above, and only when IsActive2 is set.
                        If Level > 2 AndAlso (Level < 30 OrElse Level > 35) Then
                            If DirectCast(Context, PedContext).IsActive2 Then
                                Holder04.Invoke(Context, Holder04.Holder04Slot13)
                            End If
                        End If
                    End If

                    ' For 10 s after _cooldownEnd, the released entity loses 2% of its velocity on
                    ' each tick in which it moves faster than 0.1 and the map ray check returns
                    ' False. Example: 10 falls to about 3.64 after 50 ticks (0.98^50 ≈ 0.364).
                    If _isAlerted Then
                        Dim isExpired As Boolean
                        If EntityChecker.Invoke(_vehicleRef, EntityChecker.ExistsSlot) Then
                            currentTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                            elapsed = TimeMath.Invoke(currentTime, _cooldownEnd, TimeMath.SubtractSlot)
                            isExpired = TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 10000.0
                        Else
                            ' If the released entity fails the ExistsSlot test, the decay is
                            ' dropped at once.
                            isExpired = True
                        End If
                        If isExpired Then
                            _isAlerted = False
                        Else
                            velocity = PositionReader.Invoke(_vehicleRef, PositionReader.VelocitySlot)
                            If VectorDistance2.Invoke(velocity, VectorDistance2.LengthSlot) > 0.1 Then
                                If Not RayCaster.Invoke(_vehicleRef, 0.1, GTA.IntersectOptions.Map, 0.5, False, RayCaster.CastSlot) Then
                                    EntityActions.Invoke(_vehicleRef, FloatMath.Invoke(PositionReader.Invoke(_vehicleRef, PositionReader.VelocitySlot), 0.98F, FloatMath.MultiplySlot), EntityActions.SetVelocitySlot)
                                End If
                            End If
                        End If
                    End If

                    If EntityChecker.Invoke(_pendingTask, EntityChecker.ExistsSlot) Then
                        currentTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                        elapsed = TimeMath.Invoke(currentTime, _fallStart, TimeMath.SubtractSlot)
                        ' Clamps 1 - elapsed/10000 to the range [0, 1]. For example, 2500 ms since
                        ' _fallStart gives 0.75, and 10000 ms or more gives 0, which releases
                        ' _pendingTask.
                        fadeFactor = MathUtil.Invoke(1.0, MathUtil.Invoke(0.0, 1.0 - TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) / 10000.0, MathUtil.MaxSlot), MathUtil.MinSlot)
                        If fadeFactor <= 0.0 Then
                            _pendingTask = Nothing
                        Else
                            interval = 300
                            currentTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                            elapsed = TimeMath.Invoke(currentTime, _deadline, TimeMath.SubtractSlot)
                            elapsedMs = TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot)
                            ' _level cycles 1 → 2 → 3 → 1. The first two steps wait 300 ms each.
                            ' At 3 the wait stretches to 750 + 1000 × (1 - fade), so a fade of
                            ' 0.75 gives 1000 ms. Between 300 ms and that value nothing changes.
                            If elapsedMs > interval Then
                                If _level = 1 Then
                                    _level = 2
                                ElseIf _level = 2 Then
                                    _level = 3
                                ElseIf _level = 3 Then
                                    interval = CInt(MathUtil2.Invoke(750.0 + 1000.0 * (1.0 - fadeFactor), MathUtil2.RoundSlot))
                                    If elapsedMs > interval Then
                                        _level = 1
                                    End If
                                End If
                                ' The recheck matters only for the 3 → 1 case, where interval was
                                ' just enlarged. It resets _deadline, but the spawn below needs
                                ' _level above 1, so stepping back to 1 spawns nothing.
                                If elapsedMs > interval Then
                                    _deadline = ClockHelper.Invoke(ClockHelper.NowSlot)
                                    If _level > 1 Then
                                        ' The offset depends on the PedQuery SecondQuery result.
                                        ' The scale is max(0.25, 0.5 × fade): fade 1 gives 0.5,
                                        ' and fade 0.4 or less stays at 0.25.
                                        effectOffset = New GTA.Math.Vector3(0.00599F, -0.012F, 0.022F)
                                        If Not PedQuery.Invoke(_pendingTask, PedQuery.SecondQuery) Then
                                            effectOffset = New GTA.Math.Vector3(0.023F, 0.0F, 0.027F)
                                        End If
                                        EffectTimer.Invoke(ParticleSpawner.Invoke(_pendingTask, TextTable.Invoke(96586, TextTable.TextSlot), TextTable.Invoke(12640, TextTable.TextSlot), effectOffset, New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), MathUtil.Invoke(0.25, 0.5 * fadeFactor, MathUtil.MaxSlot), 1.0, False, -1, Nothing, -1.0, -1.0, True, ParticleSpawner.SpawnSlot), _pendingTask, 2500, -1.0, -1.0, True, EffectTimer.ScheduleSlot)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Raised on every tick of Levels 30 to 34, including the tick a Level ends. It
                    ' is not raised at 35.
                    If Level >= 30 AndAlso Level <= 34 Then
                        DirectCast(Context, PedContext).IsCleanupPending = True
                    End If
                End Sub

            End Class
        End Class

    End Class
End Namespace
