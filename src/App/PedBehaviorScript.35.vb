' Drives a ped's flight animation on each call and plays punch-hit effects and sounds.
' UpdateFlightPose exits early when ConditionChecker2.kqq flags Handle3. Otherwise it clears an
' expired stun, runs the scheduler, and fires one-shot or random side effects. It then keeps a
' base flight clip playing, picked by the FastPose setting, and layers a lean clip chosen from
' CurrentVelocity. Offset3 carries the previous call's velocity between calls. Speed2 oscillates
' to wobble the lean clip's time. ApplyPunchHit places an effect where the hit entity is and hands
' off to PlayHitSound.
Imports System.Runtime.CompilerServices
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            <MethodImpl(MethodImplOptions.NoInlining)>
            Friend Sub UpdateFlightPose()
                ' When kqq reports the handle, nothing in the method runs, including the
                ' NextCheckTime refresh below.
                Dim blocked As Boolean = ConditionChecker2.kqq(Handle3, ConditionChecker2.kpz)
                If blocked Then
                    Return
                End If

                ' NextCheckTime is stamped before any other step, so every call that passes the
                ' guard refreshes it, even one that stops at the Phase check.
                NextCheckTime = Clock.iat(Clock.ias)
                Dim currentTime As DateTime
                Dim elapsed As TimeSpan

                If IsStunned Then
                    currentTime = Clock.iat(Clock.ias)
                    elapsed = TimeMath.iav(currentTime, LastTick, TimeMath.iau)
                    ' Once the value iay derives from the time since LastTick exceeds 1500, the
                    ' stun ends. The held entity, if EntityChecks.iio accepts it, is pushed with
                    ' the ilt vector scaled by 15 through FloatMath.isf.
                    If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 1500.0 Then
                        IsStunned = False
                        If EntityChecks.iio(DirectCast(DirectCast(EntityRef, Game.Animation.EntityHolder).HeldEntity, Entity), EntityChecks.iie) Then
                            EntityForceUtil.isn(DirectCast(DirectCast(EntityRef, Game.Animation.EntityHolder).HeldEntity, Entity), FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 15.0F, FloatMath.ise), False, EntityForceUtil.ism)
                        End If
                    End If
                End If

                ' The scheduler runs before the Phase check, so it still runs for phases 2 and
                ' above, which get no pose handling.
                Scheduler.kpv(Me, Scheduler.kpf)

                If Phase >= 2 Then
                    Return
                End If

                TargetPosition2 = EntityPosition.iib(Target, EntityPosition.ihv)

                ' IsGrounded2 is cleared before the call, so vj.kcj runs at most once each time
                ' the flag is set. A Priority of zero or less still clears the flag.
                If IsGrounded2 Then
                    IsGrounded2 = False
                    If Priority > 0 Then
                        vj.kcj(Priority, HashLookup.iaj(52686, HashLookup.iag), DirectCast(Target, Entity), HashLookup.iaj(52720, HashLookup.iag), vj.kci)
                    End If
                End If

                If IsActive Then
                    ' When jlw(200, ...) succeeds, any hit lock is released. Accumulator is zeroed
                    ' so that its equality with Distance4 no longer blocks the next shake.
                    If RandomChance.jlw(200, RandomChance.jls) Then
                        If IsHitLocked Then
                            IsHitLocked = False
                            ControlHelper.ijm(False, ControlHelper.ijk)
                            Accumulator = 0.0
                        End If
                    Else
                        Dim shouldShake As Boolean
                        ' Accumulator equal to Distance4 means a shake already fired for this
                        ' distance. It cannot fire again until Distance4 changes or Accumulator is
                        ' reset.
                        If Accumulator = Distance4 Then
                            shouldShake = False
                        Else
                            currentTime = Clock.iat(Clock.ias)
                            elapsed = TimeMath.iav(currentTime, ReferenceTime2, TimeMath.iau)
                            shouldShake = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 2000.0
                        End If
                        If shouldShake Then
                            Accumulator = Distance4
                            ' Shake strength is igm of 1.5 and Distance4/500, halved. For example,
                            ' Distance4 = 400 feeds 0.8 and 1.5 into igm.
                            CameraShake.jta(8, MathUtil.igm(1.5, Distance4 / 500.0, MathUtil.igj) * 0.5, CameraShake.jsz)
                            IsHitLocked = True
                        End If
                    End If
                End If

                ' poseRate doubles every blend-in speed below: the base clip starts at 8*2 = 16.
                Dim poseRate As Double = 2.0
                Dim poseName As String = HashLookup.iaj(52462, HashLookup.iag)
                Dim poseDict As String = HashLookup.iaj(13128, HashLookup.iag)
                Dim poseTime As Double = 0.288565729558468
                Dim pose As PedSettings.TFastFlightPose = DirectCast(Config, PedSettings).FastPose

                ' Any FastPose value other than these three keeps the defaults set just above.
                Select Case pose
                    Case PedSettings.TFastFlightPose.both_v2
                        poseName = HashLookup.iaj(52608, HashLookup.iag)
                        poseDict = HashLookup.iaj(13096, HashLookup.iag)
                        poseTime = 0.34290882229805
                    Case PedSettings.TFastFlightPose.both_v1
                        poseName = HashLookup.iaj(52512, HashLookup.iag)
                        poseDict = HashLookup.iaj(52564, HashLookup.iag)
                        poseTime = 0.968
                    Case PedSettings.TFastFlightPose.relaxed
                        poseName = HashLookup.iaj(52666, HashLookup.iag)
                        poseDict = HashLookup.iaj(13096, HashLookup.iag)
                        poseTime = 0.178999999999999
                End Select

                Dim needsPose As Boolean
                ' A cancelled, non-blocking context never restarts the clip, but the clip time is
                ' still set below.
                If IsBlocking OrElse Not IsCancelled Then
                    needsPose = Not EntityCheck.iyd(DirectCast(Target, Entity), poseDict, poseName, 1.0, EntityCheck.iyb)
                Else
                    needsPose = False
                End If

                ' Starting the base clip stamps LastStrikeTime and returns. For the next 500 the
                ' lean step then takes its else branch, with BlendSpeed 1.
                If needsPose Then
                    PedAnimator.iyf(DirectCast(Target, Ped), poseDict, poseName, 8.0 * poseRate, CType(48, Game.Animation.animFlags), False, 1.0, poseTime, True, "", -8.0, -1, False, PedAnimator.iye)
                    LastStrikeTime = Clock.iat(Clock.ias)
                    Return
                End If

                ' With the clip already playing, its time is pinned to poseTime on each call,
                ' which holds the pose.
                EntityAnimator.iyn(DirectCast(Target, Entity), poseDict, poseName, poseTime, EntityAnimator.iyl)

                Dim leanName As String = HashLookup.iaj(52666, HashLookup.iag)
                Dim leanDict As String = HashLookup.iaj(13128, HashLookup.iag)
                Dim leanTime As Double = 0.959
                Dim tolerance As Double = 3.0
                ' Step and both bounds are reset on every call, so the Speed2 oscillation always
                ' runs between -0.015 and 0.015.
                [Step] = 0.00025
                SpeedThreshold = 0.015
                MinRate = -0.015

                currentTime = Clock.iat(Clock.ias)
                elapsed = TimeMath.iav(currentTime, LastStrikeTime, TimeMath.iau)

                ' Vertical speed beyond 5*3 = 15 either way picks a lean with BlendSpeed 0.55.
                ' Otherwise, sideways change is tested against 5*0.15 = 0.75.
                If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 500.0 Then
                    If CurrentVelocity.Y < -5.0 * tolerance Then
                        leanDict = HashLookup.iaj(13128, HashLookup.iag)
                        leanName = HashLookup.iaj(52756, HashLookup.iag)
                        leanTime = 0.18
                        BlendSpeed = 0.55
                    ElseIf CurrentVelocity.Y > 5.0 * tolerance Then
                        leanDict = HashLookup.iaj(13128, HashLookup.iag)
                        leanName = HashLookup.iaj(52796, HashLookup.iag)
                        leanTime = 0.690960493087769
                        BlendSpeed = 0.55
                    Else
                        ' Drift is the previous X minus the current X. For example, 2.0 then 1.0
                        ' gives 1.0, which is above 0.75 and selects the second side lean. 0.5
                        ' instead keeps the default lean with BlendSpeed 0.35.
                        Dim drift As Double = Offset3.X - CurrentVelocity.X
                        tolerance = 0.15
                        BlendSpeed = 0.15
                        If drift < -5.0 * tolerance Then
                            leanDict = HashLookup.iaj(13128, HashLookup.iag)
                            leanName = HashLookup.iaj(52836, HashLookup.iag)
                            leanTime = 0.189735587239265
                        ElseIf drift > 5.0 * tolerance Then
                            leanDict = HashLookup.iaj(52874, HashLookup.iag)
                            leanName = HashLookup.iaj(52904, HashLookup.iag)
                            leanTime = 0.574395987987518
                        Else
                            BlendSpeed = 0.35
                        End If
                    End If
                Else
                    BlendSpeed = 1.0
                End If

                ' Offset3 is saved only after drift is computed, so the next call compares against
                ' this one.
                Offset3 = CurrentVelocity

                Dim needsLean As Boolean
                If IsBlocking OrElse Not IsCancelled Then
                    needsLean = Not EntityCheck.iyd(DirectCast(Target, Entity), leanDict, leanName, 1.0, EntityCheck.iyb)
                Else
                    needsLean = False
                End If

                If needsLean Then
                    ' Blend-in speed is 5*BlendSpeed*2. For example, 0.55 gives 5.5 and 1.0 gives
                    ' 10.
                    PedAnimator.iyf(DirectCast(Target, Ped), leanDict, leanName, 5.0 * BlendSpeed * poseRate, Game.Animation.animFlags.unk2_air, False, 1.0, leanTime, True, "", -8.0, -1, False, PedAnimator.iye)
                    Return
                End If

                BlendSpeed = 0.5
                ' The lean clip time is offset by the current Speed2 wobble.
                EntityAnimator.iyn(DirectCast(Target, Entity), leanDict, leanName, leanTime + Speed2, EntityAnimator.iyl)

                If Not (SpeedThreshold > 0.0) Then
                    Return
                End If

                Dim scale As Double = 0.0
                ' The ratio is 0.00025/0.015 ≈ 0.0167 going up. Going down it is about -0.0167,
                ' because MinRate is negative. It passes through igm with 1.0 and then 0.5.
                If Direction = 1.0 Then
                    scale = MathUtil.igm(0.5, MathUtil.igm(1.0, [Step] / SpeedThreshold, MathUtil.igj), MathUtil.igi)
                Else
                    scale = MathUtil.igm(0.5, MathUtil.igm(1.0, [Step] / MinRate, MathUtil.igj), MathUtil.igi)
                End If

                Speed2 += [Step] * Direction * Intensity4 * scale

                ' Intensity4 grows by 0.01 per call until it reaches 1.0. Each reversal drops it
                ' to 0.1, so the motion restarts slowly after every turn.
                If Intensity4 < 1.0 Then
                    Intensity4 += 0.01
                End If

                ' Crossing either bound flips Direction, so Speed2 overshoots a bound by at most
                ' one step.
                If Speed2 > SpeedThreshold Then
                    Direction = -1.0
                    Intensity4 = 0.1
                ElseIf Speed2 < MinRate Then
                    Direction = 1.0
                    Intensity4 = 0.1
                End If
            End Sub

            <MethodImpl(MethodImplOptions.NoInlining)>
            Friend Sub ApplyPunchHit(hitEntity As Entity, heavy As Boolean)
                ' The effect needs a hit entity that iio accepts. The sound below plays either
                ' way.
                Dim isValid As Boolean = EntityChecks.iio(hitEntity, EntityChecks.iie)
                If isValid Then
                    ' The effect sits at the point BoneOps.isi returns for Target near the hit
                    ' entity's position, rotated 90 about Z. The result goes to sa.jtc with Target
                    ' and 300.
                    sa.jtc(ya.klo(DirectCast(Target, Entity), HashLookup.iaj(52928, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), BoneOps.isi(Target, EntityPosition.iib(hitEntity, EntityPosition.iht), BoneOps.ish), New Vector3(0.0F, 0.0F, 90.0F), 0.075, 1.0, False, -1, Nothing, -1.0, -1.0, True, ya.kln), DirectCast(Target, Entity), 300, -1.0, -1.0, True, sa.jtb)
                End If

                ' Only strong and medium are reachable from here. The basic sound is never chosen
                ' by this method.
                If heavy Then
                    PlayHitSound(TPunchHitSound.strong)
                Else
                    PlayHitSound(TPunchHitSound.medium)
                End If
            End Sub

            <MethodImpl(MethodImplOptions.NoInlining)>
            Friend Sub PlayHitSound(sound As TPunchHitSound)
                ' Each case builds its sound with DialogBuilder.jss from its own key and an
                ' ArrayHelper.jlf pick over ChannelHandle. Medium passes 4 where the other two
                ' pass 3. The result is played on Target with range 150. Any other enum value
                ' plays nothing.
                Select Case sound
                    Case TPunchHitSound.basic
                        BlipApi.ihc(DialogBuilder.jss(HashBuilder.ibf(HashBuilder.ibc), HashLookup.iaj(52950, HashLookup.iag), HashLookup.iaj(ArrayHelper.jlf(PedBehaviorScript.ChannelHandle, 1, 3, ArrayHelper.jle), HashLookup.iah), HashLookup.iaj(43556, HashLookup.iag), DialogBuilder.jsr), DirectCast(Target, Entity), False, 1.0, 150.0, False, False, 0.0, BlipApi.ihb)
                    Case TPunchHitSound.medium
                        BlipApi.ihc(DialogBuilder.jss(HashBuilder.ibf(HashBuilder.ibc), HashLookup.iaj(52982, HashLookup.iag), HashLookup.iaj(ArrayHelper.jlf(PedBehaviorScript.ChannelHandle, 1, 4, ArrayHelper.jle), HashLookup.iah), HashLookup.iaj(43556, HashLookup.iag), DialogBuilder.jsr), DirectCast(Target, Entity), False, 1.0, 150.0, False, False, 0.0, BlipApi.ihb)
                    Case TPunchHitSound.strong
                        BlipApi.ihc(DialogBuilder.jss(HashBuilder.ibf(HashBuilder.ibc), HashLookup.iaj(53012, HashLookup.iag), HashLookup.iaj(ArrayHelper.jlf(PedBehaviorScript.ChannelHandle, 1, 3, ArrayHelper.jle), HashLookup.iah), HashLookup.iaj(43556, HashLookup.iag), DialogBuilder.jsr), DirectCast(Target, Entity), False, 1.0, 150.0, False, False, 0.0, BlipApi.ihb)
                End Select
            End Sub

        End Class
    End Class
End Namespace
