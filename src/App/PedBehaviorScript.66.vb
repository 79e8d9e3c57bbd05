' Advances a staged sequence, keyed on Level from 2 through 9, in which the target ped's
' animation, the held entity and two holder entities are animated, attached, released and
' signalled. Each call makes at most one stage transition, so the method must be called
' repeatedly. Most stages wait either for the target's animation check at a fixed phase to fail,
' or for enough milliseconds since _lastUpdate, which nearly every transition restamps. Below
' Level 5 the held entity is also pushed toward the target on every call.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Friend Class ChaseBehavior
                Inherits PedContext.StateBase

                ''' <summary>
                ''' Only Level and the timestamp fields carry progress between calls. A call that
                ''' finds no condition met changes nothing, and a Level outside 2 to 9 only does the
                ''' push step.
                ''' </summary>
                Friend Sub ApplyReactions()
                    Dim flags As Game.Animation.animFlags
                    Dim currentTime As DateTime
                    Dim elapsed As TimeSpan
                    Dim canPush As Boolean
                    ' Pushing stops for good once Level reaches 5. Below that it is also skipped
                    ' whenever PedQuery.Check holds for the held entity.
                    If Me.Level >= 5 Then
                        canPush = False
                    Else
                        canPush = Not PedQuery.Check(Me.HeldEntity, PedQuery.Key)
                    End If
                    If canPush Then
                        ' The push is the difference between a bone offset point on the target and
                        ' the held entity's position, scaled by 10. For example, a difference of
                        ' (0.5, 0, 0) gives a push of (5, 0, 0).
                        EntityActions.Push(Me.HeldEntity, FloatMath.Scale(VectorOps.Subtract(BoneOps.GetOffset(Me._targetEntity, VectorFactory.Create(VectorFactory.Key), BoneOps.Key), EntityPosition.GetPosition(Me.HeldEntity, EntityPosition.Key), VectorOps.Key), 10.0F, FloatMath.Key), EntityActions.Key)
                    End If

                    ' Level 2 either starts the target's animation or, once it is running, slows
                    ' it and waits to move on.
                    If Me.Level = 2 Then
                        ' While this check fails, the clip is started (or restarted) on every
                        ' call; once the check holds, the else branch takes over.
                        If Not EntityCheck.IsAnimBefore(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), 1.0, EntityCheck.Primary) Then
                            flags = Game.Animation.animFlags.unk2_air
                            ' IsActive2 swaps the default flags for the upper-body,
                            ' rotation-allowing variant.
                            If DirectCast(Me.Context, PedContext).IsActive2 Then
                                flags = Game.Animation.animFlags.upperBody_allowRotation
                            End If
                            ' Blend-in is 4 times BlendSpeed, so a BlendSpeed of 1.5 gives 6.0.
                            PedAnimator.Play(CType(Me._targetEntity, GTA.Ped), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), 4.0 * DirectCast(Me.Context, PedContext).BlendSpeed, flags, False, 1.0, 0.13, True, "", -8.0, -1, False, PedAnimator.Key)
                        Else
                            ' Playback is held at 0.1 times BlendTarget while the stage waits to
                            ' advance.
                            EntityAnimator.SetSpeed(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), 0.1 * DirectCast(Me.Context, PedContext).BlendTarget, EntityAnimator.Key)
                            Dim proceed As Boolean
                            ' Without IsActive2 the stage advances at once. With it, the stage
                            ' advances as soon as Holder04 slot 14 is set, or otherwise after the
                            ' 300 ms wait.
                            If DirectCast(Me.Context, PedContext).IsActive2 Then
                                If Holder04.GetFlag(Me.Context, Holder04.Holder04Slot14) Then
                                    proceed = True
                                Else
                                    currentTime = Clock.GetNow(Clock.Key)
                                    elapsed = TimeMath.Subtract(currentTime, Me._lastUpdate, TimeMath.Key)
                                    ' If _lastUpdate was stamped 250 ms ago, proceed stays False
                                    ' and the next call checks again.
                                    proceed = TimeSpanMath.GetMilliseconds(elapsed, TimeSpanMath.Key) > 300.0
                                End If
                            Else
                                proceed = True
                            End If
                            If proceed Then
                                Me.Level = 3
                                EntityAnimator.SetSpeed(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), 0.1 * DirectCast(Me.Context, PedContext).BlendTarget, EntityAnimator.Key)
                                ' Restamping here makes the Level 3 wait count from this
                                ' transition.
                                Me._lastUpdate = Clock.GetNow(Clock.Key)
                            End If
                        End If

                    ElseIf Me.Level = 3 Then
                        If DirectCast(Me.Context, PedContext).IsActive2 Then
                            Holder04.GetFlag(Me.Context, Holder04.Holder04Slot14)
                        End If
                        ' The Level 3 wait scales with Holder26 slot 01: a scale of 2.0 gives 125
                        ' × 2.0 = 250 ms, and a scale of 0 makes any positive elapsed time enough.
                        currentTime = Clock.GetNow(Clock.Key)
                        elapsed = TimeMath.Subtract(currentTime, Me._lastUpdate, TimeMath.Key)
                        If TimeSpanMath.GetMilliseconds(elapsed, TimeSpanMath.Key) > 125.0 * Holder26.GetScale(Me.Context, Holder26.Holder26Slot01) Then
                            Me.Level = 4
                            ' Playback returns to the full 1.0 times BlendTarget. This transition
                            ' does not restamp _lastUpdate, because Level 4 waits on the animation
                            ' rather than on time.
                            EntityAnimator.SetSpeed(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), 1.0 * DirectCast(Me.Context, PedContext).BlendTarget, EntityAnimator.Key)
                            ' If the first holder's entity fails the validity check, the
                            ' attachment is skipped but Level still becomes 4.
                            If EntityChecks.IsValid(CType(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecks.Key) Then
                                ' The holder's entity is fixed to the target's right-hand bone at
                                ' a set offset and rotation. The same values are reused for the
                                ' reattachment at Level 7.
                                EntityLinker.Attach(CType(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), CType(Me._targetEntity, GTA.Entity), 0, BoneLookup.GetIndex(Me._targetEntity, GTA.Bone.SKEL_R_Hand, BoneLookup.Key), New GTA.Math.Vector3(0.122F, -0.005F, -0.022F), New GTA.Math.Vector3(235.7F, 169.0F, -23.8F), False, False, False, True, True, False, EntityLinker.Key)
                                AnimationControl.SetFlag(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, False, AnimationControl.Key)
                                HotkeyBinder.Bind(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, 0, HotkeyBinder.Key)
                                ObjectChecks.Exists(Me._targetEntity, ObjectChecks.Key)
                            End If
                        End If

                    ElseIf Me.Level = 4 Then
                        ' Level 4 advances once the target's animation check at 0.234 fails.
                        If Not EntityCheck.IsAnimBefore(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), 0.234, EntityCheck.Primary) Then
                            Me.Level = 5
                            ' _hasStumbled is True when the normalized heading difference between
                            ' the target and the held entity is under 90.
                            Me._hasStumbled = MathUtil2.Normalize(MathUtil.Difference(HeadingGetter.GetHeading(Me._targetEntity, HeadingGetter.Key), HeadingGetter.GetHeading(Me.HeldEntity, HeadingGetter.Key), MathUtil.Key), MathUtil2.Secondary) < 90.0
                            ' The effects below are created between the Start and Finish task
                            ' calls on the held entity.
                            PedTasks2.Run(CType(Me.HeldEntity, GTA.Ped), PedTasks2.Start)
                            BlipApi.Play(BlipFactory.Create(HashBuilder.GetDefault(HashBuilder.Key), HashLookup.GetString(96698, HashLookup.Key), BlipFactory.Key), CType(Me.HeldEntity, GTA.Entity), False, 0.85, 150.0, False, False, 0.0, BlipApi.Key)
                            ' The two spawns differ only in their X rotation, +90 and -90, giving
                            ' a mirrored pair on bone 57005.
                            EffectSpawner2.Spawn(CType(Me.HeldEntity, GTA.Entity), 57005, HashLookup.GetString(54614, HashLookup.Key), HashLookup.GetString(20754, HashLookup.Key), New GTA.Math.Vector3(0.05F, 0.05F, 0.0F), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.Key)
                            EffectSpawner2.Spawn(CType(Me.HeldEntity, GTA.Entity), 57005, HashLookup.GetString(54614, HashLookup.Key), HashLookup.GetString(20754, HashLookup.Key), New GTA.Math.Vector3(0.05F, 0.05F, 0.0F), New GTA.Math.Vector3(-90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.Key)
                            PedTasks2.Run(CType(Me.HeldEntity, GTA.Ped), PedTasks2.Finish)
                            ' _spawnTime is stamped only when PedQuery.Check holds, so otherwise
                            ' it keeps its earlier value.
                            If PedQuery.Check(Me.HeldEntity, PedQuery.Key) Then
                                Me._spawnTime = Clock.GetNow(Clock.Key)
                            End If
                            Me._lastUpdate = Clock.GetNow(Clock.Key)
                        End If

                    ElseIf Me.Level = 5 Then
                        ' Levels 5 and 6 send the True reaction signal on every call, whether or
                        ' not the stage advances.
                        Dispatcher.Signal(Me, True, Dispatcher.Reaction)
                        If Not EntityCheck.IsAnimBefore(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), 0.257, EntityCheck.Primary) Then
                            Me.Level = 6
                            ' The fixed speed of 0.15 here is not scaled by BlendTarget.
                            EntityAnimator.SetSpeed(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), 0.15, EntityAnimator.Key)
                            Me._lastUpdate = Clock.GetNow(Clock.Key)
                        End If

                    ElseIf Me.Level = 6 Then
                        Dispatcher.Signal(Me, True, Dispatcher.Reaction)
                        currentTime = Clock.GetNow(Clock.Key)
                        elapsed = TimeMath.Subtract(currentTime, Me._lastUpdate, TimeMath.Key)
                        ' The release is delayed until 350 ms after the Level 5 to 6 transition.
                        If TimeSpanMath.GetMilliseconds(elapsed, TimeSpanMath.Key) > 350.0 Then
                            Me.Level = 7
                            ' A negative speed of -1.0 is set as Level 7 begins, just before the
                            ' held entity is released.
                            EntityAnimator.SetSpeed(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), -1.0, EntityAnimator.Key)
                            EntityCleanup.Release(Me.HeldEntity, EntityCleanup.Key)
                            TargetFlags.Apply(DirectCast(Me.Context, PedContext).Data, True, True, False, False, False, TargetFlags.Key)
                            Me._lastUpdate = Clock.GetNow(Clock.Key)
                        End If

                    ElseIf Me.Level = 7 Then
                        ' From Level 7 the reaction signal is sent as False.
                        Dispatcher.Signal(Me, False, Dispatcher.Reaction)
                        ' This check and the one at Level 8 use the Secondary variant, unlike the
                        ' earlier stages.
                        If Not EntityCheck.IsAnimBefore(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), 0.232, EntityCheck.Secondary) Then
                            Me.Level = 8
                            AnimationPlayer.Stop(CType(Me.HeldEntity, GTA.Ped), HashLookup.GetString(13486, HashLookup.Key), HashLookup.GetString(96744, HashLookup.Key), 1.0, AnimationPlayer.Key)
                            BlipApi.Play(BlipFactory.Create(HashBuilder.GetDefault(HashBuilder.Key), HashLookup.GetString(96522, HashLookup.Key), BlipFactory.Key), CType(Me.HeldEntity, GTA.Entity), False, 1.0, 150.0, False, False, 0.0, BlipApi.Key)
                            EffectSpawner2.Spawn(CType(Me.HeldEntity, GTA.Entity), 57005, HashLookup.GetString(54614, HashLookup.Key), HashLookup.GetString(20754, HashLookup.Key), New GTA.Math.Vector3(0.05F, 0.05F, 0.0F), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.Key)
                            EffectSpawner2.Spawn(CType(Me.HeldEntity, GTA.Entity), 57005, HashLookup.GetString(54614, HashLookup.Key), HashLookup.GetString(20754, HashLookup.Key), New GTA.Math.Vector3(0.05F, 0.05F, 0.0F), New GTA.Math.Vector3(-90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.Key)
                            ' Fix truncates toward zero before CInt, so a normalized FlapSpeed of
                            ' 37.8 becomes 37 and -2.6 becomes -2.
                            PedDamage.Apply(Me.Context, CType(Me.HeldEntity, GTA.Ped), CInt(Fix(MathUtil2.Normalize(DirectCast(DirectCast(Me.Context, PedContext).Config, PedSettings).FlapSpeed, MathUtil2.Primary))), Nothing, True, -1.0, PedDamage.Key)
                            If Not ActionCheck.IsBlocked(Me.HeldEntity, ActionCheck.Key) Then
                                ' The held entity's key is recorded only on the unblocked path,
                                ' and it is added again if this path runs more than once for the
                                ' same entity.
                                Me._collectedIds.Add(EntityKeys.GetKey(Me.HeldEntity, EntityKeys.Key))
                                ' The effect from bone 24817 is handed to EffectTimer with 5000,
                                ' and its handle comes straight from the spawn call.
                                EffectTimer.Schedule(EffectSpawner.Spawn(CType(Me.HeldEntity, GTA.Entity), 24817, HashLookup.GetString(96586, HashLookup.Key), HashLookup.GetString(12640, HashLookup.Key), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1.0, 1.0, -1, Nothing, -1.0, -1.0, True, EffectSpawner.Key), CType(Me.HeldEntity, GTA.Entity), 5000, -1.0, -1.0, True, EffectTimer.Key)
                                ' Reattachment needs both holders' entities to pass the validity
                                ' check. Otherwise this block is skipped silently.
                                If EntityChecks.IsValid(CType(CType(Me._pendingTarget, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecks.Key) AndAlso EntityChecks.IsValid(CType(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecks.Key) Then
                                    EntityPairing.Bind(CType(Me._pendingTarget, Game.Animation.EntityHolder).HeldEntity, CType(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), 0, EntityPairing.Key)
                                    EntityLinker.Attach(CType(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), CType(Me._targetEntity, GTA.Entity), 0, BoneLookup.GetIndex(Me._targetEntity, GTA.Bone.SKEL_R_Hand, BoneLookup.Key), New GTA.Math.Vector3(0.122F, -0.005F, -0.022F), New GTA.Math.Vector3(235.7F, 169.0F, -23.8F), False, False, False, True, True, False, EntityLinker.Key)
                                    AnimationControl.SetFlag(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, False, AnimationControl.Key)
                                    HotkeyBinder.Bind(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, 0, HotkeyBinder.Key)
                                    If Not ObjectChecks.Exists(CType(Me._pendingTarget, Game.Animation.EntityHolder).HeldEntity, ObjectChecks.Key) Then
                                        AnimationControl.SetFlag(CType(Me._pendingTarget, Game.Animation.EntityHolder).HeldEntity, True, AnimationControl.Key)
                                    End If
                                    ObjectChecks.Exists(Me._targetEntity, ObjectChecks.Key)
                                    Me._pendingTask = CType(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, GTA.Prop)
                                    ' The holder stage uses _level, not Level, and starts at 1,
                                    ' with _fallStart and _deadline both stamped to the same
                                    ' moment.
                                    Me._level = 1
                                    Me._fallStart = Clock.GetNow(Clock.Key)
                                    Me._deadline = Clock.GetNow(Clock.Key)
                                End If
                            Else
                                ' On the blocked path, both holders have their alert cleared
                                ' instead of being reattached.
                                AlertSystem.SetAlert(Me._pendingTarget, False, AlertSystem.Key)
                                AlertSystem.SetAlert(Me._entity, False, AlertSystem.Key)
                            End If
                            If Not ObjectChecks.Exists(Me.HeldEntity, ObjectChecks.Key) Then
                                AnimationControl.SetFlag(Me.HeldEntity, True, AnimationControl.Key)
                            End If
                            ' The ragdoll starts on both the blocked and unblocked paths, with
                            ' 1000 and 1000 and the try-to-stand type.
                            PedRagdoll.Start(CType(Me.HeldEntity, GTA.Ped), 1000, 1000, Game.Animation.TRagdollType.try_toStand, True, True, False, PedRagdoll.Key)
                            Me._lastUpdate = Clock.GetNow(Clock.Key)
                        End If

                    ElseIf Me.Level = 8 Then
                        ' Level 8 advances once the Secondary check at 0.154 fails, then slows the
                        ' playback to -0.2.
                        If Not EntityCheck.IsAnimBefore(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), 0.154, EntityCheck.Secondary) Then
                            Me.Level = 9
                            EntityAnimator.SetSpeed(CType(Me._targetEntity, GTA.Entity), HashLookup.GetString(14876, HashLookup.Key), HashLookup.GetString(96638, HashLookup.Key), -0.2, EntityAnimator.Key)
                            Me._lastUpdate = Clock.GetNow(Clock.Key)
                        End If

                    ElseIf Me.Level = 9 Then
                        Dim delay As Short = 200
                        currentTime = Clock.GetNow(Clock.Key)
                        elapsed = TimeMath.Subtract(currentTime, Me._lastUpdate, TimeMath.Key)
                        ' Comparing milliseconds against a Short widens the Short to Double, so
                        ' the wait is just over 200 ms.
                        If TimeSpanMath.GetMilliseconds(elapsed, TimeSpanMath.Key) > delay Then
                            ' Level 9 never changes Level or _lastUpdate, so after the first 200
                            ' ms every later call signals again. The signal is False only when
                            ' both holders are valid and their entity matches the target.
                            If EntityChecks.IsValid(CType(CType(Me._pendingTarget, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecks.Key) AndAlso EntityChecks.IsValid(CType(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecks.Key) AndAlso EntityFilter.Matches(CType(Me._entity, Game.Animation.EntityHolder).HeldEntity, CType(Me._targetEntity, GTA.Entity), EntityFilter.Key) Then
                                Dispatcher.Signal(Me, False, Dispatcher.Secondary)
                            Else
                                Dispatcher.Signal(Me, True, Dispatcher.Secondary)
                            End If
                        End If
                    End If
                End Sub
            End Class
        End Class
    End Class
End Namespace
