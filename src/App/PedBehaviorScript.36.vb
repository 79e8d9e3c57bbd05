' Drives one tracked ped's effect cycle through three entry points that share the PedContext
' flags, timestamps and tuning fields. UpdateBehavior runs a throttled reaction: it moves and
' attaches the held entity, places particles, then plays a sound whose loudness depends on an
' optional source entity. ApplyEffects updates distance and level fields, picks one of three
' branches from the context flags, and may call back into that update path. ProcessNearbyPeds
' plays impact effects, pushes, ragdolls or damages entities around the target, and finally resets
' the climb state and sets LaunchVector and NextCheck.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext
            ''' <summary>
            ''' Upward vector assigned at the end of ProcessNearbyPeds, sized from Intensity3 with a
            ''' floor of 20. It is not read anywhere in the code shown here.
            ''' </summary>
            Private LaunchVector As Vector3

            ''' <summary>
            ''' The guards run in order: a pending IsStarted flag, then the armed or paused check,
            ''' then IsInvincible, then a 500 ms throttle. The sound at the end plays on every call
            ''' that gets past the throttle, even when soundOnly skips the entity work.
            ''' </summary>
            Public Sub UpdateBehavior(Optional ByVal source As Entity = Nothing, Optional ByVal range As Short = 20, Optional ByVal soundOnly As Boolean = False, Optional ByVal volume As Double = 1)
                ' IsStarted swallows exactly one call. It is cleared here, so the next call can
                ' continue past this guard.
                If IsStarted Then
                    IsStarted = False
                    Return
                End If
                If Not IsArmed AndAlso Not IsPaused Then
                    Return
                End If
                If Not IsInvincible Then
                    Return
                End If
                Dim current As Date = Clock.Run(Clock.Current)
                ' Elapsed time since StartTime4. StartTime4 is only refreshed after this check
                ' passes, so calls arriving less than 500 ms apart are dropped instead of pushing
                ' the window forward.
                Dim elapsed As TimeSpan = TimeMath.Run(current, StartTime4, TimeMath.SubtractCall)
                If TimeSpanMath.Run(elapsed, TimeSpanMath.TotalMillisecondsSlot) < 500 Then
                    Return
                End If
                StartTime4 = Clock.Run(Clock.Current)
                ' Loudness starts at the volume argument. It is only scaled down when a source
                ' entity exists, so soundOnly calls and sourceless calls keep the full volume.
                Dim loudness As Double = volume
                If Not soundOnly AndAlso EntityChecks.Run(CType(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, Entity), EntityChecks.ExistsCheck) Then
                    ' Strength is MathUtil.Max of 0.3 and Intensity3. Taking the larger value, an
                    ' Intensity3 of 0.1 still gives a strength of 0.3.
                    Dim strength As Double = MathUtil.Run(0.3, Intensity3, MathUtil.Max)
                    ' A non-zero state key on the held entity is reset to 0 before the entity is
                    ' moved, placed at the target and attached.
                    If EntityKeys.Run(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, EntityKeys.State) <> 0 Then
                        HotkeyBinder.Run(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, 0, HotkeyBinder.Reset)
                    End If
                    If ObjectChecks.Run(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, ObjectChecks.IsVisible) Then
                        AnimationControl.Run(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, False, AnimationControl.Freeze)
                    End If
                    EntityStateSetter.Run(CType(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, Entity), False, True, EntityStateSetter.ApplySlot)
                    EntityForceUtil.Run(CType(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, Entity), EntityPosition.Run(Target, EntityPosition.Position), False, EntityForceUtil.PlaceEntity)
                    AnimationControl.Run(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, True, AnimationControl.Collision)
                    ' Attaches using Offset2 after it has been passed through NativeLerp with 0.0.
                    ' The particle positions below use the unmodified Offset2.
                    AttachUtil.Run(CType(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, Entity), NativeLerp.Run(Offset2, 0.0, NativeLerp.Scale), 2, True, AttachUtil.Attach)
                    Dim sourceExists As Boolean = EntityChecks.Run(source, EntityChecks.ExistsCheck)
                    Dim isFar As Boolean = True
                    If sourceExists Then
                        Dim sourcePosition As Vector3 = EntityPosition.Run(source, EntityPosition.Position)
                        ' A source farther than range from the target counts as far. For example,
                        ' with range 20, a source 30 units away scales a volume of 1.0 to 0.85,
                        ' and a source 10 units away scales it to 0.75.
                        isFar = VectorDistance.Run(sourcePosition, EntityPosition.Run(Target, EntityPosition.Position), VectorDistance.DistanceTo) > range
                        If isFar Then
                            loudness *= 0.85
                        Else
                            loudness *= 0.75
                        End If
                    End If
                    If Not sourceExists Then
                        Dim factor As Single = 50
                        Dim velocity As Vector3 = EntityPosition.Run(Target, EntityPosition.Velocity)
                        ' Spread equals the target's speed divided by 10 (50 / 500). A grounded
                        ' target keeps only a tenth of it. At speed 20, spread is 2, or 0.2 when
                        ' grounded.
                        Dim spread As Double = factor * (VectorDistance2.Run(velocity, VectorDistance2.Length) / 500.0F)
                        If IsGrounded Then
                            spread *= 0.1
                        End If
                        ' Runs for count 5 through 10 inclusive, six effects in all. Each is
                        ' placed along Offset2 scaled by count plus spread, 0.5 above the target.
                        ' With spread 2, the multipliers run from 7 to 12.
                        Dim count As Double = 5
                        Do
                            ParticleTimer.Run(ParticleSpawner.Run(CType(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, Entity), HashLookup.Run(53044, HashLookup.Text), HashLookup.Run(12836, HashLookup.Text), BoneOps.Run(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, VectorOps.Run(VectorOps.Run(EntityPosition.Run(Target, EntityPosition.Position), FloatMath.Run(Offset2, CSng(count + spread), FloatMath.Multiply), VectorOps.Add), FloatMath.Run(VectorFactory.Run(VectorFactory.Up), 0.5F, FloatMath.Multiply), VectorOps.Add), BoneOps.WorldToLocal), New Vector3(90, 0, 0), 1.0 * strength, 1.0, False, -1, Nothing, -1.0, -1.0, True, ParticleSpawner.Start), CType(Target, Entity), 1000, -1.0, -1.0, True, ParticleTimer.Schedule)
                            count += 1
                        Loop While count <= 10
                    ElseIf isFar Then
                        ParticleTimer.Run(ParticleSpawner.Run(CType(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, Entity), HashLookup.Run(53044, HashLookup.Text), HashLookup.Run(12836, HashLookup.Text), BoneOps.Run(CType(EntityRef, Game.Animation.EntityHolder).HeldEntity, VectorOps.Run(VectorOps.Run(EntityPosition.Run(Target, EntityPosition.Position), FloatMath.Run(Offset2, 1.0F, FloatMath.Multiply), VectorOps.Add), FloatMath.Run(VectorFactory.Run(VectorFactory.Up), 0.35F, FloatMath.Multiply), VectorOps.Add), BoneOps.WorldToLocal), New Vector3(90, 0, 0), 0.5, 1.0, False, -1, Nothing, -1.0, -1.0, True, ParticleSpawner.Start), CType(Target, Entity), 500, -1.0, -1.0, True, ParticleTimer.Schedule)
                    End If
                    ' IsStunned and LastTick are only set when the held entity existed and
                    ' soundOnly was false.
                    IsStunned = True
                    LastTick = Clock.Run(Clock.Current)
                End If
                BlipApi.Run(BlipFactory.Run(HashBuilder.Run(HashBuilder.Folder), HashLookup.Run(20606, HashLookup.Text), BlipFactory.CreateSlot), CType(Target, Entity), False, loudness, 150.0, False, False, 0.0, BlipApi.PlaySound)
            End Sub

            ''' <summary>
            ''' Each call grows Distance4 and resets Scale before choosing a branch. The last branch
            ''' returns early, but these changes stay in place.
            ''' </summary>
            Public Sub ApplyEffects()
                IsCombatActive = False
                Scheduler.Run(Me, Scheduler.Reset)
                If IsActive Then
                    ControlHelper.Run(False, ControlHelper.Enable)
                End If
                AnimationPlayer.Run(CType(Target, Ped), HashLookup.Run(13128, HashLookup.Text), HashLookup.Run(52256, HashLookup.Text), 1.5, AnimationPlayer.StopSlot)
                ' A zero Distance4 is seeded from Lift, then Drag is added on every call. For
                ' example, with Lift 3 and Drag 0.5, the first call gives 3.5 and the second gives
                ' 4.0.
                If Distance4 = 0 Then
                    Distance4 = CType(Config, PedSettings).Lift
                End If
                Distance4 += CType(Config, PedSettings).Drag
                Scale = 1
                Dim strength As Double = MathUtil.Run(0.3, Intensity3, MathUtil.Max)
                ' HasTimer takes priority over IsCancelled and IsEngaged. Only the first two
                ' branches reach the camera shake and the flag changes at the end.
                If HasTimer Then
                    Level = 4
                    ' The arguments match UpdateBehavior's defaults: no source, range 20, not
                    ' sound-only, volume 1.0.
                    AudioUtil.Run(Me, Nothing, 20, False, 1.0, AudioUtil.Update)
                    If ModelLoader.Run(ModelLoader.IsLoaded) Then
                        ' The effect is anchored at a point 0.9 units below the target, snapped
                        ' through VectorMath.Snap. It is only spawned when ModelLoader reports
                        ' loaded.
                        ExplosionSpawner.Run(CType(Game.Animation.EffectAnchor, Entity), HashLookup.Run(53086, HashLookup.Text), HashLookup.Run(20754, HashLookup.Text), VectorMath.Run(VectorOps.Run(EntityPosition.Run(Target, EntityPosition.Position), FloatMath.Run(VectorFactory.Run(VectorFactory.Down), 0.9F, FloatMath.Multiply), VectorOps.Add), VectorMath.Snap), VectorFactory.Run(VectorFactory.Zero), 2.0 * strength, 1.0, ExplosionSpawner.SpawnSlot)
                    End If
                ElseIf IsCancelled OrElse IsEngaged Then
                    Level = 3
                    ' IsAutopilot copies IsEngaged. It is false when this branch was entered only
                    ' because IsCancelled was set.
                    IsAutopilot = IsEngaged
                Else
                    ' With neither a timer nor cancel or engage set, the climb stops and the
                    ' scheduler is halted and cleared. Returning here skips the shake and leaves
                    ' IsBlocked and IsDescending unchanged.
                    ClimbRate = 0
                    Scheduler.Run(Me, Scheduler.Halt)
                    Scheduler.Run(Me, Scheduler.Clear)
                    Return
                End If
                CameraShake.Run(2, 0.1, CameraShake.ShakeCamera)
                IsBlocked = False
                IsDescending = True
            End Sub

            ''' <summary>
            ''' Runs the effects first, then the area push, then resets the climb state. NextCheck
            ''' ends one second after the call's finishing time, which includes any delay taken
            ''' inside.
            ''' </summary>
            Friend Sub ProcessNearbyPeds()
                If PedQuery.Run(Target, PedQuery.IsRagdoll) Then
                    ControlUtil.Run(Me, ControlUtil.Release)
                End If
                ' Runs after any ragdoll release, so the scheduler is reset in both cases.
                Scheduler.Run(Me, Scheduler.Reset)
                SoundEmitter.Run(-1, HashLookup.Run(53116, HashLookup.Text), CType(Target, Entity), HashLookup.Run(53144, HashLookup.Text), SoundEmitter.Play)
                SoundPlayer.Run(BlipFactory.Run(HashBuilder.Run(HashBuilder.Folder), HashLookup.Run(20606, HashLookup.Text), BlipFactory.CreateSlot), EntityPosition.Run(Target, EntityPosition.Position), False, 0.5, 150.0, False, False, 0.0, SoundPlayer.PlayAt)
                If ModelLoader.Run(ModelLoader.IsLoaded) Then
                    Dim strength As Double = MathUtil.Run(0.3, Intensity3, MathUtil.Max)
                    ' Uses the same below-target anchor point as the explosion that follows, and
                    ' both scale with the 0.3-floored strength.
                    ParticleTimer.Run(ParticleSpawner.Run(CType(Game.Animation.EffectAnchor, Entity), HashLookup.Run(53044, HashLookup.Text), HashLookup.Run(12836, HashLookup.Text), VectorMath.Run(VectorOps.Run(EntityPosition.Run(Target, EntityPosition.Position), FloatMath.Run(VectorFactory.Run(VectorFactory.Down), 0.9F, FloatMath.Multiply), VectorOps.Add), VectorMath.Snap), VectorFactory.Run(VectorFactory.Zero), 1.0 * strength, 1.0, False, -1, Nothing, -1.0, -1.0, True, ParticleSpawner.Start), CType(Target, Entity), 1000, -1.0, -1.0, True, ParticleTimer.Schedule)
                    ExplosionSpawner.Run(CType(Game.Animation.EffectAnchor, Entity), HashLookup.Run(53086, HashLookup.Text), HashLookup.Run(20754, HashLookup.Text), VectorMath.Run(VectorOps.Run(EntityPosition.Run(Target, EntityPosition.Position), FloatMath.Run(VectorFactory.Run(VectorFactory.Down), 0.9F, FloatMath.Multiply), VectorOps.Add), VectorMath.Snap), VectorFactory.Run(VectorFactory.Zero), 2.0 * strength, 1.0, ExplosionSpawner.SpawnSlot)
                    If IsActive Then
                        ' While IsActive, the time scale drops to 0.5 around a 100 ms Delays call
                        ' and is then restored to 1.0. The restore only happens if that call
                        ' returns normally.
                        HudMetrics.Run(0.5F, HudMetrics.TimeScale)
                        Delays.Run(100, Delays.ihd)
                        HudMetrics.Run(1.0F, HudMetrics.TimeScale)
                    End If
                End If
                CameraShake.Run(2, 0.15, CameraShake.ShakeCamera)
                If IsActive Then
                    ScriptHelpers.Run(ScriptHelpers.Notify)
                End If
                ' Qualified with PedBehaviorScript, so this reads the outer class's IsActive
                ' rather than the context's own IsActive checked above.
                If Not PedBehaviorScript.IsActive Then
                    ' The radius grows with Intensity3 but never falls below 5. For example,
                    ' Intensity3 1.0 gives 15, while 0.2 would give 3 and so uses 5.
                    Dim radius As Double = MathUtil.Run(5.0, 15.0 * Intensity3, MathUtil.Max)
                    Dim nearbyEntities As Entity() = DecalSpawnHelper.Run(EntityPosition.Run(Target, EntityPosition.Position), CSng(radius), DecalSpawnHelper.Nearby)
                    For Each nearby As Entity In nearbyEntities
                        ' Each entity is handled inside its own Try, so an exception on one entity
                        ' is discarded and the loop continues with the next.
                        Try
                            ' The target itself is excluded by comparing handles. Entities that no
                            ' longer exist or fail the visibility check are skipped.
                            If EntityChecks.Run(nearby, EntityChecks.ExistsCheck) AndAlso EntityKeys.Run(nearby, EntityKeys.Handle) <> EntityKeys.Run(Target, EntityKeys.Handle) AndAlso ObjectChecks.Run(nearby, ObjectChecks.IsVisible) Then
                                Dim nearbyPosition As Vector3 = EntityPosition.Run(nearby, EntityPosition.Position)
                                ' Force falls linearly to zero at the radius. For example, with
                                ' radius 15, distance 6 and Intensity3 1.0, force is 0.6. Entities
                                ' outside the radius get a negative force and are skipped by the
                                ' 0.01 threshold.
                                Dim force As Double = (1 - VectorDistance.Run(nearbyPosition, EntityPosition.Run(Target, EntityPosition.Position), VectorDistance.DistanceTo) / radius) * Intensity3
                                If force > 0.01 Then
                                    If EntityChecks.Run(nearby, EntityChecks.IsPedOp) Then
                                        ' Only peds that are not in a vehicle are ragdolled and
                                        ' damaged. Damage is CInt of 25 times Intensity3, and CInt
                                        ' uses banker's rounding, so 12.5 becomes 12.
                                        If Not EntityChecks.Run(EntityLookup.Run(CType(nearby, Ped), EntityLookup.Vehicle), EntityChecks.ExistsCheck) Then
                                            PedRagdoll.Run(CType(nearby, Ped), 1000, 1000, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.ApplySlot)
                                            PedDamage.Run(Me, CType(nearby, Ped), CInt(25.0 * Intensity3), Nothing, True, -1.0, PedDamage.Damage)
                                        End If
                                    ElseIf EntityChecks.Run(nearby, EntityChecks.IsVehicleOp) Then
                                        ' Offset steps from -0.5 to 0.5 by 0.25, five passes in
                                        ' all. Each pass starts 2 units from the vehicle toward
                                        ' the target.
                                        Dim offset As Double = -0.5
                                        Do
                                            Dim point As Vector3 = VectorOps.Run(EntityPosition.Run(nearby, EntityPosition.Position), FloatMath.Run(VectorMath.Run(VectorOps.Run(EntityPosition.Run(Target, EntityPosition.Position), EntityPosition.Run(nearby, EntityPosition.Position), VectorOps.Subtract), VectorMath.Normalize), 2.0F, FloatMath.Multiply), VectorOps.Add)
                                            ' The point, with its Z shifted by the current offset,
                                            ' goes through a native together with the vehicle. The
                                            ' returned vector replaces the point before it is used
                                            ' in the next call.
                                            point = [Function].Call(Of Vector3)(CType(2482816124249826099UL, Hash), New InputArgument() {EntityArgs.Run(nearby, EntityArgs.FromEntity), FloatArgs.Run(point.X, FloatArgs.FromSingle), FloatArgs.Run(point.Y, FloatArgs.FromSingle), NativeArgs2.Run(point.Z + offset, NativeArgs2.FromDouble)})
                                            ' Called with the same value, 300 times force, in both
                                            ' magnitude slots. At force 0.6 that is 180 for each
                                            ' of the five points.
                                            NativeInvoker.Run(CType(11663533030030266153UL, Hash), New InputArgument() {EntityArgs.Run(nearby, EntityArgs.FromEntity), FloatArgs.Run(point.X, FloatArgs.FromSingle), FloatArgs.Run(point.Y, FloatArgs.FromSingle), FloatArgs.Run(point.Z, FloatArgs.FromSingle), NativeArgs2.Run(300.0 * force, NativeArgs2.FromDouble), NativeArgs2.Run(300.0 * force, NativeArgs2.FromDouble), ArgValues.Run(1, ArgValues.FromInteger)}, NativeInvoker.InvokeSlot)
                                            offset += 0.25
                                        Loop While offset <= 0.5
                                    ElseIf [Function].Call(Of Boolean)(CType(1304045565746447143UL, Hash), New InputArgument() {EntityArgs.Run(nearby, EntityArgs.FromEntity)}) AndAlso Not PedQuery.Run(nearby, PedQuery.IsFleeing) Then
                                        ' Reached only for entities that are neither peds nor
                                        ' vehicles and that pass the native check and are not
                                        ' fleeing.
                                        ExplosionHelper.Run(EntityPosition.Run(nearby, EntityPosition.Position), Game.Animation.TExplosionType.Bike, 0.5, 0.0, False, False, Nothing, ExplosionHelper.Spawn)
                                    End If
                                    ' Runs for every entity above the 0.01 force threshold,
                                    ' including peds in vehicles. The direction points from the
                                    ' target to a spot 2 units above the entity, scaled by force
                                    ' times 5.
                                    EntityActions.Run(nearby, FloatMath.Run(FloatMath.Run(VectorMath.Run(VectorOps.Run(VectorOps.Run(EntityPosition.Run(nearby, EntityPosition.Position), FloatMath.Run(VectorFactory.Run(VectorFactory.Up), 2.0F, FloatMath.Multiply), VectorOps.Add), EntityPosition.Run(Target, EntityPosition.Position), VectorOps.Subtract), VectorMath.Normalize), CSng(force), FloatMath.Multiply), 5.0F, FloatMath.Multiply), EntityActions.ApplyForceRun)
                                    ' Uses the same direction scaled by force times 10, with the
                                    ' sum of the Top and Front vectors passed as the second
                                    ' argument.
                                    Drawer.Run(nearby, FloatMath.Run(FloatMath.Run(VectorMath.Run(VectorOps.Run(VectorOps.Run(EntityPosition.Run(nearby, EntityPosition.Position), FloatMath.Run(VectorFactory.Run(VectorFactory.Up), 2.0F, FloatMath.Multiply), VectorOps.Add), EntityPosition.Run(Target, EntityPosition.Position), VectorOps.Subtract), VectorMath.Normalize), CSng(force), FloatMath.Multiply), 10.0F, FloatMath.Multiply), VectorOps.Run(VectorFactory.Run(VectorFactory.Top), VectorFactory.Run(VectorFactory.Front), VectorOps.Add), Drawer.ApplyForceSpin)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If
                ' These fields are reset on every call, whichever effects above ran.
                IsActive2 = True
                Cooldown = 5
                ClimbRate = 0
                HeightAboveGround = 0
                DescentRate = 0
                ' LaunchVector points straight up with magnitude MathUtil.Max of 20 and 60 times
                ' Intensity3. For example, Intensity3 0.5 gives 30, while 0.2 gives 12 and so uses
                ' 20.
                LaunchVector = FloatMath.Run(VectorFactory.Run(VectorFactory.Up), CSng(MathUtil.Run(20.0, 60.0 * Intensity3, MathUtil.Max)), FloatMath.Multiply)
                Dim current As Date = Clock.Run(Clock.Current)
                NextCheck = TimerFactory.Run(current, New TimeSpan(0, 0, 1), TimerFactory.Add)
            End Sub
        End Class
    End Class
End Namespace
