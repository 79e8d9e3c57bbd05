' Drives a ped's scripted ground-punch sequence and the teardown of its watcher. PedDamageHandler
' is a small state machine: ApplyHit arms it once, then repeated ApplyDamage calls advance stages
' 1 to 4 by polling animation progress and elapsed time. At stage 2 it spawns the impact effects,
' shakes and knocks back nearby entities. StopEffects returns it to idle. PedWatcher.RunSequence2
' resets the watcher's Level, switches animation state on the parent context's Target, stops three
' animations and releases any marker held in Tag.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Public Class PedWatcher

                ''' <summary>
                ''' Only does work while Level is positive, and zeroes Level first, so calling it
                ''' again before Level rises does nothing.
                ''' </summary>
                Public Sub RunSequence2()
                    Dim shouldEnable As Boolean
                    Dim hasTag As Boolean

                    If Level > 0 Then
                        Level = 0

                        ' The enable call happens only when the object check on Target returns
                        ' False; the disable call below runs either way.
                        shouldEnable = Not ObjectChecks.Check(CType(Parent, PedContext).Target, ObjectChecks.CheckHandler)

                        If shouldEnable Then
                            AnimationControl.SetState(CType(Parent, PedContext).Target, True, AnimationControl.EnableHandler)
                        End If

                        AnimationControl.SetState(CType(Parent, PedContext).Target, False, AnimationControl.DisableHandler)

                        ' The three animations are stopped with different values (10.0, 1.5, 1.5)
                        ' passed in the same argument position.
                        SpeechHelper.StopAnimation(CType(CType(Parent, PedContext).Target, Ped), TextTable.GetText(13256, TextTable.Source), TextTable.GetText(20670, TextTable.Source), 10.0, SpeechHelper.StopAnimationHandler)
                        SpeechHelper.StopAnimation(CType(CType(Parent, PedContext).Target, Ped), TextTable.GetText(13158, TextTable.Source), TextTable.GetText(20710, TextTable.Source), 1.5, SpeechHelper.StopAnimationHandler)
                        SpeechHelper.StopAnimation(CType(CType(Parent, PedContext).Target, Ped), TextTable.GetText(13016, TextTable.Source), TextTable.GetText(20544, TextTable.Source), 1.5, SpeechHelper.StopAnimationHandler)

                        ' The marker in Tag is removed before Tag is cleared, so the entity
                        ' reference is still available for the remove call.
                        hasTag = Tag IsNot Nothing

                        If hasTag Then
                            EntityMarker.Remove(Tag, EntityMarker.RemoveHandler)
                            Tag = Nothing
                            CleanupHelper.Release(Nothing, CleanupHelper.ReleaseHandler)
                        End If
                    End If
                End Sub

                ''' <summary>
                ''' Reports whether the shared watcher slot is unset; check this before calling
                ''' GetCurrent.
                ''' </summary>
                Friend Shared Function IsEmpty() As Boolean
                    Return [Shared] Is Nothing
                End Function

                Friend Shared Function GetCurrent() As PedWatcher
                    ' Casts the shared slot to PedWatcher and returns Nothing when the slot is
                    ' empty.
                    Return CType([Shared], PedWatcher)
                End Function
            End Class

            Partial Friend Class PedDamageHandler
                ''' <summary>
                ''' Owning PedContext, held as Object and cast at each use; every method reads
                ''' Target through it.
                ''' </summary>
                Private _owner As Object = Nothing
                ''' <summary>
                ''' 0 means idle, and 1 to 4 are the sequence steps advanced by ApplyDamage; only
                ''' ApplyHit moves it off 0 and only StopEffects sets it back.
                ''' </summary>
                Private _stage As Byte = 0
                ''' <summary>
                ''' Time of the last stage reset, read by the 2000 ms timeout and the 500 ms stage-3
                ''' wait.
                ''' </summary>
                Private _stageTime As Date
                Private _pedEntity As Object = Nothing
                ''' <summary>
                ''' Point the ped is pulled toward on every ApplyDamage tick: the ped's position at
                ''' hit time plus the HeadHeight vector.
                ''' </summary>
                Private _aimPoint As Vector3
                Private _hitEntity As Object = Nothing
                ''' <summary>
                ''' Hit strength passed to ApplyHit, later capped and used to choose between the two
                ''' impact branches and to scale the radius and the push.
                ''' </summary>
                Private _intensity As Double = 1.0
                Private Shared _instance As Object

                ''' <summary>
                ''' Captures the owner and reads its current Target immediately; ApplyHit and
                ''' ApplyDamage read Target again in case it has changed.
                ''' </summary>
                Public Sub New(o As PedContext)
                    _owner = o
                    _pedEntity = CType(_owner, PedContext).Target
                End Sub

                ''' <summary>
                ''' Arms the sequence only from idle, so hits that arrive while a sequence is
                ''' running are ignored and their entity and strength are lost.
                ''' </summary>
                Public Sub ApplyHit(o As Entity, s As Double)
                    _pedEntity = CType(_owner, PedContext).Target

                    If _stage = 0 Then
                        _stage = 1
                        _intensity = s
                        ' The owner's second target position is reset and its engaged and alert
                        ' flags are cleared before the sequence begins.
                        CType(_owner, PedContext).TargetPosition2 = New Vector3()
                        Holder12.Run(_owner, Holder12.Holder12Slot10)
                        CType(_owner, PedContext).Engaged = False
                        CType(_owner, PedContext).IsAlert = False
                        Holder12.Run(_owner, Holder12.Holder12Slot11)
                        EntityActions.ApplyForce(_pedEntity, VectorFactory.Get(VectorFactory.WorldUp), EntityActions.ApplyForceHandler)
                        CType(_owner, PedContext).LastCheckTime = ClockHelper.GetNow(ClockHelper.NowHandler)
                        _hitEntity = o
                        ' Snapshot of the ped's position at hit time; it is not updated later, so
                        ' the pull in ApplyDamage always aims back at this spot.
                        _aimPoint = VectorMath.Apply(VectorOps.Combine(PositionReader.Read(_pedEntity, PositionReader.Position), VectorFactory.Get(VectorFactory.HeadHeight), VectorOps.Add), VectorMath.ModeCopy)
                        _stageTime = ClockHelper.GetNow(ClockHelper.NowHandler)
                    End If
                End Sub

                ''' <summary>
                ''' True from ApplyHit until StopEffects; the caller should keep calling ApplyDamage
                ''' while this holds.
                ''' </summary>
                Public Function IsActive() As Boolean
                    Return _stage > 0
                End Function

                ''' <summary>
                ''' Per-tick driver that does nothing unless ApplyHit has armed the handler. It
                ''' pulls the ped toward _aimPoint with ten times the offset vector, then runs one
                ''' stage step.
                ''' </summary>
                Public Sub ApplyDamage()
                    Dim currentTime As Date
                    Dim elapsed As TimeSpan
                    Dim handPos As Vector3
                    Dim reached As Boolean
                    Dim impactPos As Vector3
                    Dim decalSize As Double
                    Dim decals As List(Of PedAnimations.TDecalTypes)
                    Dim radius As Double
                    Dim entities As Entity()
                    Dim index As Integer
                    Dim valid As Boolean
                    Dim force As Double
                    Dim push As Vector3
                    Dim entityPos As Vector3
                    Dim touching As Boolean
                    Dim isPed As Boolean
                    Dim close As Boolean
                    Dim isVehicle As Boolean
                    Dim attachment As PedAnimations.AttachmentData
                    Dim forward As Vector3
                    Dim target As Entity
                    Dim direction As Vector3

                    If _stage > 0 Then
                        _pedEntity = CType(_owner, PedContext).Target
                        CType(_owner, PedContext).LastCheckTime = ClockHelper.GetNow(ClockHelper.NowHandler)
                        EntityActions.ApplyForce(_pedEntity, FloatMath.Scale(VectorOps.Combine(_aimPoint, PositionReader.Read(_pedEntity, PositionReader.Position), VectorOps.Subtract), 10.0F, FloatMath.ScaleHandler), EntityActions.ApplyForceHandler)

                        currentTime = ClockHelper.GetNow(ClockHelper.NowHandler)
                        elapsed = TimeMath.Subtract(currentTime, _stageTime, TimeMath.SubtractHandler)

                        ' The timeout counts from the last _stageTime reset, which happens only at
                        ' the 1-to-2 and 2-to-3 moves. Stage 3 waits 500 ms and does not reset the
                        ' clock, so stage 4 has about 1500 ms left before slot 12 runs.
                        If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.MillisecondsHandler) > 2000.0 Then
                            Holder12.Run(Me, Holder12.Holder12Slot12)
                            Return
                        End If

                        If _stage = 1 Then
                            ' Stage 1 keeps starting the animation and returns until the animation
                            ' check passes; only then does it move on.
                            If Not EntityCheck.CheckAnim(CType(_pedEntity, Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 1.0, EntityCheck.CheckAnimHandler) Then
                                PedAnimator.PlayAnim(CType(_pedEntity, Ped), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 12.0, PedAnimations.animFlags.unk2_air, False, 1.0, 0.321934409141541, True, "", -8.0, -1, False, PedAnimator.PlayAnimHandler)
                                Return
                            End If

                            _stage = 2
                            ' Full speed on entering stage 2, so the animation plays through to
                            ' the point that stage 2 polls for.
                            EntityAnimator.SetAnimSpeed(CType(_pedEntity, Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 1.0, EntityAnimator.SetAnimSpeedHandler)

                            forward = VectorMath.Apply(PositionReader.Read(_pedEntity, PositionReader.Forward), VectorMath.ModeDirection)
                            handPos = VectorMath.Apply(VectorOps.Combine(VectorOps.Combine(BoneReader.GetBonePosition(_pedEntity, Bone.SKEL_R_Hand, BoneReader.BonePositionHandler), VectorFactory.Get(VectorFactory.HeadHeight), VectorOps.Add), FloatMath.Scale(forward, 0.3F, FloatMath.ScaleHandler), VectorOps.Add), VectorMath.ModeCopy)

                            If DistanceCalc.Distance(handPos, PositionReader.Read(_pedEntity, PositionReader.Position), DistanceCalc.Distance3D) <= 1.0F Then
                                reached = handPos.Z > PositionReader.Read(_pedEntity, PositionReader.Position).Z
                            Else
                                reached = True
                            End If

                            If reached Then
                                handPos = BoneOps.OffsetPosition(_pedEntity, VectorOps.Combine(VectorOps.Combine(FloatMath.Scale(VectorFactory.Get(VectorFactory.ForwardAxis), 0.75F, FloatMath.ScaleHandler), VectorFactory.Get(VectorFactory.UpAxis), VectorOps.Add), FloatMath.Scale(VectorFactory.Get(VectorFactory.RightAxis), 0.25F, FloatMath.ScaleHandler), VectorOps.Add), BoneOps.OffsetHandler)
                            End If

                            ' Starts the 2000 ms window for stage 2.
                            _stageTime = ClockHelper.GetNow(ClockHelper.NowHandler)

                        ElseIf _stage = 2 Then
                            ' Stays in stage 2 while the animation check at this phase value still
                            ' returns True; the impact happens on the first tick after it returns
                            ' False.
                            If EntityCheck.CheckAnim(CType(_pedEntity, Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.341934409141541, EntityCheck.CheckAnimHandler) Then
                                Return
                            End If

                            _stage = 3
                            ' Near-zero speed holds the animation almost still during the 500 ms
                            ' stage-3 pause.
                            EntityAnimator.SetAnimSpeed(CType(_pedEntity, Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.05, EntityAnimator.SetAnimSpeedHandler)

                            ' Impact point: right 0.2 and forward 0.2 in the ped's local space,
                            ' plus the HeadHeight vector.
                            impactPos = VectorMath.Apply(VectorOps.Combine(BoneOps.OffsetPosition(_pedEntity, VectorOps.Combine(FloatMath.Scale(VectorFactory.Get(VectorFactory.RightAxis), 0.2F, FloatMath.ScaleHandler), FloatMath.Scale(VectorFactory.Get(VectorFactory.ForwardAxis), 0.2F, FloatMath.ScaleHandler), VectorOps.Add), BoneOps.OffsetHandler), VectorFactory.Get(VectorFactory.HeadHeight), VectorOps.Add), VectorMath.ModeCopy)

                            ' Both particle effects are skipped when the loader is not ready; the
                            ' rest of the impact still runs.
                            If ModelLoader.IsReady(ModelLoader.ReadyHandler) Then
                                ExplosionSpawner.StartEffect(CType(PedAnimations.EffectAnchor, Entity), TextTable.GetText(95926, TextTable.Source), TextTable.GetText(95988, TextTable.Source), VectorMath.Apply(impactPos, VectorMath.ModeEffect), New Vector3(45.0F, 0.0F, 45.0F), 2.0, 1.0, ExplosionSpawner.StartEffectHandler)
                                ExplosionSpawner.StartEffect(CType(PedAnimations.EffectAnchor, Entity), TextTable.GetText(96018, TextTable.Source), TextTable.GetText(20754, TextTable.Source), VectorMath.Apply(impactPos, VectorMath.ModeEffect), New Vector3(0.0F, 0.0F, 0.0F), 2.0, 1.0, ExplosionSpawner.StartEffectHandler)
                            End If

                            ' The stored intensity is combined with 3.0 through the min handler,
                            ' and the result replaces the field for the rest of the sequence.
                            _intensity = MathUtil.Choose(3.0, _intensity, MathUtil.MinHandler)

                            ' Above 0.5 the owner's ground-punch effect is configured and run
                            ' instead. Only intensities of 0.5 or less reach the shake, decal and
                            ' knockback code.
                            If _intensity > 0.5 Then
                                CType(CType(_owner, PedContext)._groundPunchEffect, ActivePedState).MinRange = _intensity
                                CType(CType(_owner, PedContext)._groundPunchEffect, ActivePedState).MaxRange = 0.25
                                CType(CType(_owner, PedContext)._groundPunchEffect, ActivePedState).BlendWeight = 0.25
                                Holder12.Run(CType(_owner, PedContext)._groundPunchEffect, Holder12.Holder12Slot13)
                            Else
                                CameraShake.Shake(2, 0.05 * _intensity, CameraShake.ShakeHandler)

                                ' Multiplication binds first, so this is random times 1.5 plus
                                ' intensity. With a random value of 0.5 and intensity 0.4 it gives
                                ' 0.75 + 0.4 = 1.15, and each decal is then 2.15 wide and 2.15
                                ' tall.
                                decalSize = Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandler) * 1.5 + 1.0 * _intensity

                                decals = New List(Of PedAnimations.TDecalTypes)()
                                decals.Add(PedAnimations.TDecalTypes.bang_concrete_bang)
                                decals.Add(PedAnimations.TDecalTypes.bang_concrete_bang2)
                                decals.Add(PedAnimations.TDecalTypes.bang_glass)
                                decals.Add(PedAnimations.TDecalTypes.bang_glass2)

                                ' Three decals go down, at the impact point and at two shifted
                                ' copies of it, each picking its own type from the four listed
                                ' above.
                                DecalEmitter.AddDecal(impactPos, decals(RandomPicker.NextInt(PedBehaviorScript.ChannelHandle, 0, CountDecalTypes(decals), RandomPicker.NextIntHandler)), 1.0 + decalSize, 1.0 + decalSize, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.AddDecalHandler)
                                DecalEmitter.AddDecal(RotationFactory.Shift(impactPos, 0.5F, RotationFactory.ShiftHandler), decals(RandomPicker.NextInt(PedBehaviorScript.ChannelHandle, 0, CountDecalTypes(decals), RandomPicker.NextIntHandler)), 1.0 + decalSize, 1.0 + decalSize, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.AddDecalHandler)
                                DecalEmitter.AddDecal(RotationFactory.Shift(impactPos, 0.1F, RotationFactory.ShiftHandler), decals(RandomPicker.NextInt(PedBehaviorScript.ChannelHandle, 0, CountDecalTypes(decals), RandomPicker.NextIntHandler)), 1.0 + decalSize, 1.0 + decalSize, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.AddDecalHandler)

                                ' The search radius grows linearly with intensity; at 0.4 it is
                                ' 4.0.
                                radius = 10.0 * _intensity
                                entities = DecalSpawnHelper.GetNearbyEntities(PositionReader.Read(_pedEntity, PositionReader.Position), CSng(radius), DecalSpawnHelper.NearbyHandler)

                                index = 0
                                While index < entities.Length
                                    target = entities(index)

                                    Try
                                        ' An entity is affected only if it exists, is not excluded
                                        ' for the owner, passes the object check and fails the ped
                                        ' query. The conditions short-circuit, so later checks are
                                        ' skipped once one fails.
                                        valid = EntityChecker.Check(target, EntityChecker.ExistsCheck) AndAlso Not EntityFilter.Matches(_owner, target, EntityFilter.ExcludedCheck) AndAlso ObjectChecks.Check(target, ObjectChecks.CheckHandler) AndAlso Not PedQuery.Test(target, PedQuery.TestHandler)

                                        If valid Then
                                            entityPos = PositionReader.Read(target, PositionReader.Position)
                                            ' Falloff from the distance to the ped, combined with
                                            ' 0.25 through the max handler. With radius 4.0 and a
                                            ' distance of 1.0, 1 - 0.25 gives 0.75.
                                            force = MathUtil.Choose(0.25, 1.0 - DistanceCalc.Distance(entityPos, PositionReader.Read(_pedEntity, PositionReader.Position), DistanceCalc.Distance3D) / radius, MathUtil.MaxHandler)

                                            touching = EntityFilter.Matches(_pedEntity, target, EntityFilter.TouchingCheck)
                                            If touching Then
                                                ' An entity touching the ped takes full force no
                                                ' matter how far its position is from the ped.
                                                force = 1.0
                                            End If

                                            isPed = EntityChecker.Check(target, EntityChecker.PedCheck)

                                            If isPed Then
                                                PedRagdoll.Apply(CType(target, Ped), 1000, 1000, PedAnimations.TRagdollType.arms_windMill, True, True, False, PedRagdoll.RagdollHandler)

                                                entityPos = PositionReader.Read(target, PositionReader.Position)
                                                ' Damage uses horizontal distance only. Peds within
                                                ' 3 units take CInt(250 * force), so force 0.75
                                                ' gives 187.5, which rounds to 188 under banker's
                                                ' rounding.
                                                close = DistanceCalc.Distance(entityPos, PositionReader.Read(_pedEntity, PositionReader.Position), DistanceCalc.Distance2D) < 3.0F

                                                If close Then
                                                    PedDamage.ApplyDamage(_owner, CType(target, Ped), CInt(250.0 * force), Nothing, True, -1.0, PedDamage.ApplyDamageHandler)
                                                End If

                                                ' Tasks are cleared and a pain sound plays for every
                                                ' affected ped, even those too far away to take
                                                ' damage.
                                                PedTasks2.ClearTasks(CType(target, Ped), PedTasks2.ClearHandler)
                                                PainSounds.PlayPain(CType(target, Ped), PedAnimations.TPainType.pain_long, PainSounds.PlayPainHandler)
                                            Else
                                                isVehicle = EntityChecker.Check(target, EntityChecker.VehicleCheck)

                                                If isVehicle Then
                                                    ' Vehicles are damaged from the ped's position with
                                                    ' fixed amounts; movement is scaled by force, so
                                                    ' force 0.75 gives CInt 188 and CShort 412.
                                                    VehicleDamage.Damage(CType(target, Vehicle), PositionReader.Read(_pedEntity, PositionReader.Position), 200.0, 200.0, 0.0, 1.0, 0.2, VehicleDamage.DamageHandler)
                                                    PedMovement.Apply(target, CInt(250.0 * force), CShort(550.0 * force), 0, PedMovement.ApplyHandler)
                                                End If
                                            End If

                                            ' Direction runs from the ped to the target, with
                                            ' twice the world-up vector added before normalizing,
                                            ' so knockback always has an upward component.
                                            direction = VectorMath.Apply(VectorOps.Combine(VectorOps.Combine(PositionReader.Read(target, PositionReader.Position), PositionReader.Read(_pedEntity, PositionReader.Position), VectorOps.Subtract), FloatMath.Scale(VectorFactory.Get(VectorFactory.WorldUp), 2.0F, FloatMath.ScaleHandler), VectorOps.Add), VectorMath.ModeNormalize)

                                            Drawer.Push(target, FloatMath.Scale(direction, 5.0F, FloatMath.ScaleHandler), VectorOps.Combine(VectorFactory.Get(VectorFactory.SpinX), VectorFactory.Get(VectorFactory.SpinZ), VectorOps.Add), Drawer.PushHandler)

                                            ' Push magnitude is 25 * force * intensity; with force
                                            ' 0.75 and intensity 0.4 its length is 7.5.
                                            push = FloatMath.Scale(FloatMath.Scale(FloatMath.Scale(direction, 25.0F, FloatMath.ScaleHandler), CSng(force), FloatMath.ScaleHandler), CSng(_intensity), FloatMath.ScaleHandler)

                                            attachment = AttachmentFactory.Create(target, push, CInt(250.0 * ActivityProbe.Measure(_owner, target, ActivityProbe.MeasureHandler)), Bone.SKEL_ROOT, "", AttachmentFactory.CreateHandler)
                                            ' The flag is set when the push length exceeds the
                                            ' owner's configured AttackCount value.
                                            attachment.IsOverThreshold = VectorDistance2.Length(push, VectorDistance2.LengthHandler) > CType(CType(_owner, PedContext).Config, PedSettings).AttackCount
                                            attachment.Charge = CType(CType(_owner, PedContext).Config, PedSettings).ChargeTime
                                            attachment.Combo = CType(CType(_owner, PedContext).Config, PedSettings).ComboIndex
                                            ' Only the local reference is dropped here; the fields
                                            ' above were already set on the object the factory
                                            ' returned.
                                            attachment = Nothing
                                        End If
                                    Catch ex As Exception
                                    End Try

                                    index += 1
                                End While

                                ' A single explosion is added five units above the ped after all
                                ' nearby entities are handled, still inside the low-intensity
                                ' branch.
                                ExplosionHelper.AddExplosion(VectorOps.Combine(PositionReader.Read(_pedEntity, PositionReader.Position), FloatMath.Scale(VectorFactory.Get(VectorFactory.WorldUp), 5.0F, FloatMath.ScaleHandler), VectorOps.Add), PedAnimations.TExplosionType.Bike, 0.0, 0.0, False, True, Nothing, ExplosionHelper.AddExplosionHandler)
                            End If

                            ' The clock is reset on both impact branches, so the 500 ms stage-3
                            ' wait starts from the impact.
                            _stageTime = ClockHelper.GetNow(ClockHelper.NowHandler)

                        ElseIf _stage = 3 Then
                            currentTime = ClockHelper.GetNow(ClockHelper.NowHandler)
                            elapsed = TimeMath.Subtract(currentTime, _stageTime, TimeMath.SubtractHandler)

                            ' After 500 ms the animation resumes at half speed, and stage 4 waits
                            ' for it to pass a later phase.
                            If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.MillisecondsHandler) > 500.0 Then
                                _stage = 4
                                EntityAnimator.SetAnimSpeed(CType(_pedEntity, Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.5, EntityAnimator.SetAnimSpeedHandler)
                            End If

                        ElseIf _stage = 4 Then
                            ' Once the animation check at this phase returns False, slot 12 is run
                            ' with this handler; stage 4 itself changes no state here.
                            If Not EntityCheck.CheckAnim(CType(_pedEntity, Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.481934409141541, EntityCheck.CheckAnimHandler) Then
                                Holder12.Run(Me, Holder12.Holder12Slot12)
                            End If
                        End If
                    End If
                End Sub

                ''' <summary>
                ''' Returns to idle and stops the punch animation only if a sequence was active, so
                ''' calling it twice is harmless. After this, ApplyHit can arm the handler again.
                ''' </summary>
                Public Sub StopEffects()
                    If _stage > 0 Then
                        _stage = 0
                        SpeechHelper.StopAnimation(CType(_pedEntity, Ped), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 1.5, SpeechHelper.StopAnimationHandler)
                    End If
                End Sub
            End Class
        End Class
    End Class
End Namespace
