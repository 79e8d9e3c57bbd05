' Runs a ped's three-stage landing effect, driven by the State field. UpdateAnimation clears
' Engaged, and when ActionRunner is idle and IsActive2 is off it moves State to 1 and records
' Intensity5, Threshold2 and StartTime6. ApplyDecalEffects then moves the ped on each call: from 1
' (starting the animation) to 2 (one-shot force, decal and effects) to 3 (holding the pose until
' Threshold2 ms have passed). ResetAnimation returns State to 0, and each stage depends on values
' set by UpdateAnimation.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Friend Sub UpdateAnimation()
                ' Engaged acts as a one-shot trigger. It is cleared first so a single engagement
                ' starts the sequence at most once.
                If Engaged Then
                    Engaged = False
                    If CStr(AnimDict) <> "" Then
                        SpeechHelper.StopAnimation(CType(Target, Ped), CStr(AnimDict2), CStr(AnimDict), 1.5, SpeechHelper.StopAnimationHandle)
                    End If
                    If Not ActionRunner.IsBusy(Me, ActionRunner.IsBusyHandle) Then
                        If Not IsActive2 Then
                            State = 1
                            ' Intensity grows as Height becomes more negative: a Height of -120
                            ' gives -120 / -60 = 2.0 before MathUtil.Limit bounds it with 1.0 and
                            ' MathUtil.IntensityLimit.
                            Intensity5 = MathUtil.Limit(1.0, Height / -60.0, MathUtil.IntensityLimit)
                            ' The hold time for stage 3 scales with intensity, so an intensity of
                            ' 2.0 gives 1000 ms, bounded through MathUtil.Limit with 500 and
                            ' ThresholdLimit.
                            Threshold2 = CShort(MathUtil.Limit(500.0, 500.0 * Intensity5, MathUtil.ThresholdLimit))
                            ' StartTime6 is the single reference time used by both the 1500 ms
                            ' limit in stage 1 and the Threshold2 limit in stage 3.
                            StartTime6 = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                        End If
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Steps the sequence forward by one stage per call and does nothing while State is 0.
            ''' </summary>
            Friend Sub ApplyDecalEffects()
                If State > 0 Then
                    ' Each guard below ends the sequence through PromptApi.Finish and returns, so
                    ' no later stage runs on that call.
                    If ActionRunner.IsBusy(Me, ActionRunner.IsBusyHandle) Then
                        PromptApi.Finish(Me, PromptApi.FinishHandle)
                        Return
                    End If
                    If Not IsActive AndAlso Not IsDisabled Then
                        PromptApi.Finish(Me, PromptApi.FinishHandle)
                        Return
                    End If
                    ' Stage 1 is abandoned if Height has risen above -25 before the animation
                    ' began.
                    If State = 1 AndAlso Height > -25.0 Then
                        PromptApi.Finish(Me, PromptApi.FinishHandle)
                        Return
                    End If

                    If State = 1 Then
                        Dim currentTime As DateTime = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                        Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, StartTime6, TimeMath.SubtractHandle)
                        ' If the animation has not started within 1500 ms of StartTime6, the
                        ' sequence ends instead of waiting without limit.
                        If TimeSpanMath.GetMilliseconds(elapsed, TimeSpanMath.GetMillisecondsHandle) > 1500.0 Then
                            PromptApi.Finish(Me, PromptApi.FinishHandle)
                            Return
                        End If
                        ' The animation is requested on each call until the entity reports it
                        ' playing. Only then does the stage advance, so stage 2 always sees the
                        ' pose running.
                        If Not EntityCheck.IsPlayingAnimation(CType(Target, Entity), "", "", 1.0, EntityCheck.IsPlayingAnimationHandle) Then
                            PedAnimator.PlayAnimation(CType(Target, Ped), "", "", 12.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.27, True, "", -8.0, -1, False, PedAnimator.PlayAnimationHandle)
                        Else
                            State = 2
                        End If

                    ElseIf State = 2 Then
                        ' Stage 2 runs once: it pushes the target 15 units along ForceDirection
                        ' and ends by setting State to 3.
                        EntityActions.ApplyForce(Target, FloatMath.Multiply(VectorFactory.GetVector(VectorFactory.ForceDirection), 15.0F, FloatMath.MultiplyHandle), EntityActions.ApplyForceHandle)
                        ' A capsule of radius 0.2 is swept from the target's position to Radius
                        ' units along ForceDirection, ignoring the target itself.
                        Dim hit As RaycastResult = RaycastSpawner.CastCapsule(PositionReader.GetPosition(Target, PositionReader.GetPositionHandle), VectorOps.Add(PositionReader.GetPosition(Target, PositionReader.GetPositionHandle), FloatMath.Multiply(VectorFactory.GetVector(VectorFactory.ForceDirection), CSng(Radius), FloatMath.MultiplyHandle), VectorOps.AddHandle), 0.2F, IntersectOptions.Everything, CType(Target, Entity), RaycastSpawner.CastCapsuleHandle)
                        Dim groundPosition As Vector3 = PositionReader.GetPosition(Target, PositionReader.GetPositionHandle)
                        Dim decalPosition As Vector3 = VectorMath.Adjust(VectorOps.Add(RotationFactory.Around(groundPosition, 0.3F, RotationFactory.AroundHandle), FloatMath.Multiply(VectorFactory.GetVector(VectorFactory.LiftDirection), 2.0F, FloatMath.MultiplyHandle), VectorOps.AddHandle), VectorMath.AdjustHandle)
                        ' The impact is applied when the sweep hit nothing, when it hit something
                        ' that is not an entity, or when decalPosition lies within 0.7 of the
                        ' target.
                        Dim canApply As Boolean = Not HitUtil.GetFlag(hit, HitUtil.DidHitHandle) OrElse Not HitUtil.GetFlag(hit, HitUtil.DidHitEntityHandle) OrElse DistanceCalc.GetDistance(decalPosition, PositionReader.GetPosition(Target, PositionReader.GetPositionHandle), DistanceCalc.GetDistanceHandle) < 0.7

                        Dim affected As New List(Of Entity)
                        ' The entity struck by the sweep is listed first. The filter below
                        ' excludes it so it is not added twice.
                        If HitUtil.GetFlag(hit, HitUtil.DidHitEntityHandle) Then
                            affected.Add(HitEntityFinder.GetHitEntity(hit, HitEntityFinder.GetHitEntityHandle))
                        End If

                        ' The search radius scales with intensity, so an intensity of 2.0 searches
                        ' 20 units around the target.
                        Dim nearby As Entity() = DecalSpawnHelper.GetNearbyEntities(PositionReader.GetPosition(Target, PositionReader.GetPositionHandle), CSng(10.0 * Intensity5), DecalSpawnHelper.GetNearbyEntitiesHandle)
                        For Each nearbyEntity As Entity In nearby
                            ' A failing check on one entity only skips that entity, and the rest
                            ' of the list is still processed.
                            Try
                                Dim include As Boolean = EntityChecker.Exists(nearbyEntity, EntityChecker.ExistsHandle) AndAlso Not EntityComparer.AreSame(nearbyEntity, CType(Target, Entity), EntityComparer.AreSameHandle) AndAlso Not EntityFilter.IsAttached(nearbyEntity, CType(Target, Entity), EntityFilter.IsAttachedHandle) AndAlso Not EntityComparer.AreSame(nearbyEntity, HitEntityFinder.GetHitEntity(hit, HitEntityFinder.GetHitEntityHandle), EntityComparer.AreSameHandle)
                                If include Then
                                    affected.Add(nearbyEntity)
                                End If
                            Catch ex As Exception
                            End Try
                        Next

                        For Each affectedEntity As Entity In affected
                            Try
                            Catch ex As Exception
                            End Try
                        Next

                        If canApply Then
                            ' With intensity 1.0 and a draw of 0.5, decalSize is 1.0 + 1.5 = 2.5
                            ' and effectScale is 1.0 + 1.0 + 0.5 = 2.5.
                            Dim decalSize As Double = Intensity5 * 1.0 + Chance.NextDouble(ChannelHandle, Chance.NextDoubleHandle) * 3.0
                            Dim effectScale As Double = Intensity5 + 1.0 + Chance.NextDouble(ChannelHandle, Chance.NextDoubleHandle)
                            Dim decals As New List(Of Game.Animation.TDecalTypes)
                            decals.Add(Game.Animation.TDecalTypes.bang_concrete_bang)
                            decals.Add(Game.Animation.TDecalTypes.bang_concrete_bang2)
                            ' One of the two listed concrete decal types is chosen at random
                            ' through RandomPicker.NextIndex. The same size is used for both
                            ' dimensions.
                            DecalEmitter.AddDecal(decalPosition, decals(RandomPicker.NextIndex(ChannelHandle, 0, GetDecalCount(decals), RandomPicker.NextIndexHandle)), decalSize, decalSize, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.AddDecalHandle)
                            ' An effect is placed at each foot bone, lifted 0.2 along
                            ' LiftDirection and converted to an offset from the target.
                            ExplosionSpawner.StartEffect(CType(Target, Entity), "", "", BoneOps.GetOffset(Target, VectorOps.Add(VectorMath.Adjust(BoneReader.GetBonePosition(Target, Bone.IK_L_Foot, BoneReader.GetBonePositionHandle), VectorMath.AdjustHandle), FloatMath.Multiply(VectorFactory.GetVector(VectorFactory.LiftDirection), 0.2F, FloatMath.MultiplyHandle), VectorOps.AddHandle), BoneOps.GetOffsetHandle), VectorFactory.GetVector(VectorFactory.NoRotation), effectScale, 1.0, ExplosionSpawner.StartEffectHandle)
                            ExplosionSpawner.StartEffect(CType(Target, Entity), "", "", BoneOps.GetOffset(Target, VectorOps.Add(VectorMath.Adjust(BoneReader.GetBonePosition(Target, Bone.IK_R_Foot, BoneReader.GetBonePositionHandle), VectorMath.AdjustHandle), FloatMath.Multiply(VectorFactory.GetVector(VectorFactory.LiftDirection), 0.2F, FloatMath.MultiplyHandle), VectorOps.AddHandle), BoneOps.GetOffsetHandle), VectorFactory.GetVector(VectorFactory.NoRotation), effectScale, 1.0, ExplosionSpawner.StartEffectHandle)
                            ' The camera shakes only when IsActive is set.
                            If IsActive Then
                                CameraShaker.Shake(GTA.CameraShake.MediumExplosion, 0.05F, CameraShaker.ShakeHandle)
                            End If
                            ' The extra blip is created only for stronger impacts, and its scale
                            ' grows with intensity: 0.4 × 2.0 = 0.8.
                            If Intensity5 > 0.5 Then
                                BlipApi.Attach(BlipFactory.Create(HashBuilder.Build(HashBuilder.BuildHandle), "", BlipFactory.CreateHandle), CType(Target, Entity), False, 0.4 * Intensity5, 150.0, False, False, 0.0, BlipApi.AttachHandle)
                            End If
                        End If
                        ' The stage advances even when canApply is false, so stage 2 never
                        ' repeats.
                        State = 3

                    ElseIf State = 3 Then
                        ' Stage 3 nearly stops the animation at phase 0.289 to hold the landing
                        ' pose.
                        EntityAnimator.SetAnimationValue(CType(Target, Entity), "", "", 0.01, EntityAnimator.SpeedHandle)
                        EntityAnimator.SetAnimationValue(CType(Target, Entity), "", "", 0.289, EntityAnimator.TimeHandle)
                        Dim currentTime As DateTime = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                        Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, StartTime6, TimeMath.SubtractHandle)
                        ' Threshold2 is measured from StartTime6, not from entry into stage 3, so
                        ' part of the hold time may already be used up by stages 1 and 2.
                        If TimeSpanMath.GetMilliseconds(elapsed, TimeSpanMath.GetMillisecondsHandle) > Threshold2 Then
                            PromptApi.Finish(Me, PromptApi.FinishHandle)
                        End If
                    End If
                End If
            End Sub

            Friend Sub ResetAnimation()
                ' Resets only a running sequence. It clears IsDisabled and stops the animation
                ' with a 1.5 blend.
                If State > 0 Then
                    State = 0
                    IsDisabled = False
                    SpeechHelper.StopAnimation(CType(Target, Ped), "", "", 1.5, SpeechHelper.StopAnimationHandle)
                End If
            End Sub

        End Class

    End Class
End Namespace
