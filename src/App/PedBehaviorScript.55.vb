' The partial PedContext class drives a target ped through a small state machine. RunMainLoop
' consumes the one-shot HasTimer flag, resets the aim and counter state and plays an animation,
' and it sets Stage to 1 when the ped is near the ground and several checks pass. RunCombatLogic
' then moves Stage from 1 to 2 once the stage animation is detected, and StopStageAnimation clears
' Stage and stops that animation. RunAimingSequence applies a single push to the target, guarded
' by Fired, and adds extra effects when Distance3 exceeds the configured CooldownTimer. HasTimer,
' Stage and Fired are state shared across these methods; RunCombatLogic does nothing while
' HasTimer is still set.
Imports GTA
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    #Region "Other Classes"
    Friend Partial Class PedContext

        Friend Sub RunMainLoop()
            If Not HasTimer Then Return
            ' Clearing the flag first makes the body run once per setting of HasTimer, and later
            ' calls return at the guard until something sets it again.
            HasTimer = False
            PromptApi.ksk(Me, PromptApi.ksf)
            AimPoint = New Vector3()
            ' IsAiming acts as a latch, so the Phase2 delay is requested only on the call where
            ' aiming first switches on.
            If Not IsAiming Then
                IsAiming = True
                Delays.ihm(Phase2, Delays.ihj)
            End If
            ' The previous Counter is kept before the reset. For example, Counter 5 leaves
            ' LastMode at 5 and Counter at 0.
            LastMode = Counter
            Counter = 0
            EntityAnimator.iyn(DirectCast(Target, Entity), DirectCast(AnimDictionary2, String), DirectCast(AnimDict3, String), 0.8, EntityAnimator.iyk)
            PromptApi.ksk(Me, PromptApi.ksd)
            Dim groundPos As Vector3 = VectorMath.iyt(EntityPosition.iib(Target, EntityPosition.iht), VectorMath.iyq)
            ' The target's height above groundPos, passed through MathUtil3.jwt, must be under
            ' 2.0. A result of 1.5 counts as near ground, while 2.0 or more does not.
            Dim nearGround As Boolean = MathUtil3.jwt(EntityPosition.iib(Target, EntityPosition.iht).Z - groundPos.Z, MathUtil3.jws) < 2.0F
            If Not IsActive2 Then
                If nearGround AndAlso Not PedQuery.jpn(Target, PedQuery.jou) Then
                    ' The two CameraControl calls differ only in 4.0 versus 1000.0, with the
                    ' Delays call between them, so the order of these three steps must be kept.
                    CameraControl.ixi(Target, 4.0F, CameraControl.ixg)
                    Delays.ihm(0, Delays.ihd)
                    CameraControl.ixi(Target, 1000.0F, CameraControl.ixg)
                End If
            End If
            ' Every condition must hold, including the computed hash equal to the fixed constant,
            ' before Stage becomes 1. Stage 1 is the only entry point into RunCombatLogic's staged
            ' work.
            If nearGround AndAlso Not IsActive2 AndAlso Not PedQuery.jpn(Target, PedQuery.jou) AndAlso Not PedQuery.jpn(Target, PedQuery.jox) AndAlso CInt(HashCalc.imv(StringHasher.imt(HashSeed.imr(Target, HashSeed.imq), StringHasher.ims), HashCalc.imu)) = -1569615261 Then
                Stage = 1
            End If
        End Sub

        Friend Sub PlayIdleAnimation()
            ' This repeats RunMainLoop's animation pair, but it goes through AnimationPlayer with
            ' 1.5 instead of EntityAnimator with 0.8.
            AnimationPlayer.izt(DirectCast(Target, Ped), DirectCast(AnimDictionary2, String), DirectCast(AnimDict3, String), 1.5, AnimationPlayer.izs)
        End Sub

        Friend Sub RunCombatLogic()
            ' A pending HasTimer, the StateQuery check and a Stage of 0 each end the call before
            ' any prompt or animation work.
            If HasTimer Then Return
            If StateQuery.kua(Me, StateQuery.kth) Then Return
            If Not (Stage > 0) Then Return
            ' Both this branch and the IsAlerted3 branch send the same ksg prompt and skip all
            ' stage handling.
            If ActionRunner.kin(Me, ActionRunner.kia) OrElse IsActive2 Then
                PromptApi.ksk(Me, PromptApi.ksg)
                Return
            End If
            If IsAlerted3 Then
                PromptApi.ksk(Me, PromptApi.ksg)
                Return
            End If
            If Stage = 1 Then
                ' While the check at 1.0 fails, each call re-requests the animation through
                ' PedAnimator. Only the call after the check succeeds moves Stage to 2.
                If Not EntityCheck.iyd(DirectCast(Target, Entity), HashLookup.iaj(13044, HashLookup.iag), HashLookup.iaj(54738, HashLookup.iag), 1.0, EntityCheck.iyb) Then
                    PedAnimator.iyf(DirectCast(Target, Ped), HashLookup.iaj(13044, HashLookup.iag), HashLookup.iaj(54738, HashLookup.iag), 8.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.1, True, "", -8.0, -1, False, PedAnimator.iye)
                Else
                    Stage = 2
                End If
            ElseIf Stage = 2 Then
                ' In Stage 2 a failed check at 0.25 only sends the ksg prompt. Stage stays at 2
                ' until StopStageAnimation resets it.
                If Not EntityCheck.iyd(DirectCast(Target, Entity), HashLookup.iaj(13044, HashLookup.iag), HashLookup.iaj(54738, HashLookup.iag), 0.25, EntityCheck.iyb) Then
                    PromptApi.ksk(Me, PromptApi.ksg)
                End If
            End If
        End Sub

        Friend Sub StopStageAnimation()
            ' Because of the Stage > 0 guard, a second call has no effect and the animation is
            ' stopped only once.
            If Stage > 0 Then
                ' Stage is reset before the animation stops, so RunCombatLogic stops acting on
                ' later calls.
                Stage = 0
                AnimationPlayer.izt(DirectCast(Target, Ped), HashLookup.iaj(13044, HashLookup.iag), HashLookup.iaj(54738, HashLookup.iag), 1.0, AnimationPlayer.izs)
            End If
        End Sub

        Public Sub RunAimingSequence()
            ' The early returns that follow, except the IsActive2 one here, call CameraUtil.kou
            ' before leaving.
            If IsActive2 Then Return
            If ActionRunner.kin(Me, ActionRunner.kia) Then
                CameraUtil.kou(Me, CameraUtil.kot)
                Return
            End If
            If PedQuery.jpn(Target, PedQuery.jou) OrElse Not ActionCheck.jev(Target, ActionCheck.jee) OrElse PedQuery.jpn(Target, PedQuery.jov) Then
                CameraUtil.kou(Me, CameraUtil.kot)
                Return
            End If
            If ActionRunner.kin(Me, ActionRunner.kil) OrElse IsEnabled Then
                CameraUtil.kou(Me, CameraUtil.kot)
                Return
            End If
            ' Fired is a one-shot latch, so the push below happens only while it is 0, and CleanUp
            ' reads the same value.
            If Fired = 0 Then
                ' When this condition holds, an alert is raised and Fired stays 0, so a later call
                ' can try the push again.
                If ConditionChecker2.kqq(Me, ConditionChecker2.kpy) Then
                    AlertSystem.ken(Me, False, AlertSystem.kef)
                    Return
                End If
                Fired = 1
                Offset4 = EntityPosition.iib(Target, EntityPosition.ihv)
                ' Zeroing Z leaves only the horizontal part of the stored position.
                Offset4.Z = 0.0F
                Dim pushScale As Double = 1.0
                If ActionRunner.kin(Me, ActionRunner.kih) Then
                    pushScale = 1.0
                End If
                ' Effects run only when Distance3 is strictly greater than CooldownTimer. For
                ' example, 12 against 10 plays them, while 10 against 10 skips them.
                If Distance3 > DirectCast(Config, PedSettings).CooldownTimer Then
                    AudioUtil.jhp(Me, Nothing, 20, True, 0.6, AudioUtil.jho)
                    BlipApi.ihc(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), HashLookup.iaj(53466, HashLookup.iag), BlipFactory.ieh), DirectCast(Target, Entity), False, 0.8, 150.0, False, False, 0.0, BlipApi.ihb)
                    CameraShake.jta(2, 0.05, CameraShake.jsz)
                    Dim minScale As Double = 0.1
                    Dim maxScale As Double = 0.5
                    ' The seven spawner calls differ only in the second numeric argument, and each
                    ' uses 0.1 and 0.5 as its scale pair with 1000.
                    EffectSpawner.iyj(DirectCast(Target, Entity), 57005, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * minScale, 1.0 * maxScale, 1000, DirectCast(Target, Entity), -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(DirectCast(Target, Entity), 18905, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * minScale, 1.0 * maxScale, 1000, DirectCast(Target, Entity), -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(DirectCast(Target, Entity), 52301, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * minScale, 1.0 * maxScale, 1000, DirectCast(Target, Entity), -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(DirectCast(Target, Entity), 14201, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * minScale, 1.0 * maxScale, 1000, DirectCast(Target, Entity), -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(DirectCast(Target, Entity), 31086, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * minScale, 1.0 * maxScale, 1000, DirectCast(Target, Entity), -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(DirectCast(Target, Entity), 45509, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * minScale, 1.0 * maxScale, 1000, DirectCast(Target, Entity), -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(DirectCast(Target, Entity), 40269, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * minScale, 1.0 * maxScale, 1000, DirectCast(Target, Entity), -1.0, -1.0, True, EffectSpawner.iyi)
                    If ModelLoader.iks(ModelLoader.ikm) Then
                        ' With inclusive bounds the loop runs nine times, for 0, 45 and so on up
                        ' to 360, so 0 and 360 both spawn at the same heading.
                        For angle As Double = 0.0 To 360.0 Step 45.0
                            ExplosionSpawner.izz(DirectCast(Game.Animation.EffectAnchor, Entity), HashLookup.iaj(20726, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), VectorMath.iyt(VectorOps.isl(EntityPosition.iib(Target, EntityPosition.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 0.5F, FloatMath.ise), VectorOps.isj), VectorMath.iyp), New Vector3(90.0F, CSng(angle), 0.0F), 2.0, 1.0, ExplosionSpawner.izy)
                        Next
                    End If
                End If
                Dim targetObj As Object = Target
                Dim targetPed As Ped = DirectCast(targetObj, Ped)
                ' The offset is a VectorFactory vector scaled in turn by WindResistance, by
                ' MathUtil.igm(0.5, Distance3) and by pushScale. It is then combined with the
                ' target's position and passed to EntityActions.izr.
                EntityActions.izr(targetObj, VectorOps.isl(EntityPosition.iib(targetPed, EntityPosition.ihv), FloatMath.isf(FloatMath.isf(FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), CSng(DirectCast(Config, PedSettings).WindResistance), FloatMath.ise), CSng(MathUtil.igm(0.5, Distance3, MathUtil.igi)), FloatMath.ise), CSng(pushScale), FloatMath.ise), VectorOps.isj), EntityActions.izf)
                ' LastSwitch is stamped only when the push runs, whereas LastUpdate3 is stamped on
                ' every call that passes the guards.
                LastSwitch = Clock.iat(Clock.ias)
            End If
            LastUpdate3 = Clock.iat(Clock.ias)
        End Sub

        Public Sub CleanUp()
            ' The ActionInvoker call is made only when the push never happened during this
            ' context's lifetime.
            If Fired = 0 Then
                ActionInvoker.itl(Me, False, False, ActionInvoker.ith)
            End If
        End Sub
    End Class
    #End Region

End Class
End Namespace
