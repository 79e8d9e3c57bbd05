' Drives a ped's pose sequence and tears it down again. UpdatePose acts on the Attempts counter. A
' first call at 1 applies an entity force and moves the counter to 2. Calls at 2 then lift the
' target, play a configured pose, face it and play an idle clip, and swing the idle speed back and
' forth. StopPoseAnimations zeroes Attempts, which stops UpdatePose from acting, stops the clips
' and may invoke a follow-up action. StopEffects releases the two effect handles. The methods
' share Attempts, IsActive2, _amplitude, _offset and the Speed2 swing fields.
Imports System.Runtime.CompilerServices
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script
    Partial Friend Class PedContext

        ''' <summary>
        ''' Each call advances the sequence by at most one stage and often returns early, so the
        ''' later steps only run over several calls.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub UpdatePose()
            Dim hasAttempts As Boolean, timedOut As Boolean
            Dim currentTime As DateTime, elapsed As TimeSpan
            Dim isFirstAttempt As Boolean, isSecondAttempt As Boolean
            Dim lift As Vector3
            Dim animName As String, animDict As String, animSpeed As Double
            Dim upPose As PedSettings.THyperFlightUpPose
            Dim playMain As Boolean
            Dim heading As Double
            Dim rotation As Vector3
            Dim idleName As String, idleDict As String, idleSpeed As Double
            Dim keepHeading As Boolean, playIdle As Boolean, canSwing As Boolean
            Dim factor As Double
            Dim goingUp As Boolean, canGrow As Boolean, aboveTop As Boolean, belowBottom As Boolean
            Dim blendFactor As Double

            hasAttempts = Attempts > 0
            ' Zero or negative Attempts, as left by StopPoseAnimations, makes every call a no-op.
            If Not hasAttempts Then Return
            currentTime = Clock.GetNow(Clock.NowHandler)
            elapsed = TimeMath.Subtract(currentTime, BeginTime, TimeMath.SubtractHandler)
            ' The time check comes before both attempt branches, so once more than 200 ms have
            ' passed since BeginTime the sequence is ended instead of advanced.
            timedOut = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsHandler) > 200
            If timedOut Then
                Scheduler.Invoke(Me, Scheduler.EndHandler)
                Return
            End If
            ' This branch runs once. It resets _amplitude to 1 so the lift starts from its base,
            ' and clears IsActive2, which StopPoseAnimations tests before its ray cast.
            isFirstAttempt = (Attempts = 1)
            If isFirstAttempt Then
                Attempts = 2
                EntityForcer.Apply(DirectCast(Target, Entity), 2000, EntityForcer.ApplyHandler)
                _amplitude = 1
                Scheduler.Invoke(Me, Scheduler.NextHandler)
                IsActive2 = False
                Return
            End If
            isSecondAttempt = (Attempts = 2)
            ' Values other than 1 or 2, for example 3, do nothing.
            If Not isSecondAttempt Then Return
            EndTime = Clock.GetNow(Clock.NowHandler)
            Intensity2 = 2
            NextCheckTime = Clock.GetNow(Clock.NowHandler)
            ' The lift grows over calls because _amplitude rises by 0.015 * Drift after each use.
            ' With Drift 1 it goes 1, 1.015, 1.03 and so on.
            lift = FloatMath.Scale(VectorFactory.Create(VectorFactory.UpVector), CSng(MathUtil.Compute(BaseHeight, Scale2 * _amplitude, MathUtil.FirstHandler)), FloatMath.ScaleHandler)
            ' The magnitude passed is the lift length plus 5%.
            ForceApplier2.Apply(Me, VectorDistance2.Length(lift, VectorDistance2.LengthHandler) * 1.05, True, ForceApplier2.ApplyHandler)
            EntityActions.Apply(Target, lift, EntityActions.ApplyHandler)
            _amplitude += 0.015 * Drift
            ' A blend factor of 2 doubles the blend-in values: the main pose gets 8 * 2 = 16, and
            ' the idle gets 5 * 1 * 2 = 10.
            blendFactor = 2
            ' This name and dictionary pair is the fallback when HyperUpPose matches none of the
            ' three cases below.
            animName = HashLookup.GetString(52462, HashLookup.GetStringHandler)
            animDict = HashLookup.GetString(13128, HashLookup.GetStringHandler)
            animSpeed = 0.288565729558468
            upPose = DirectCast(Config, PedSettings).HyperUpPose
            Select Case upPose
                Case PedSettings.THyperFlightUpPose.both_v2
                    animName = HashLookup.GetString(52608, HashLookup.GetStringHandler)
                    animDict = HashLookup.GetString(13096, HashLookup.GetStringHandler)
                    animSpeed = 0.34290882229805
                Case PedSettings.THyperFlightUpPose.both_v1
                    animName = HashLookup.GetString(52512, HashLookup.GetStringHandler)
                    animDict = HashLookup.GetString(52564, HashLookup.GetStringHandler)
                    animSpeed = 0.968
                Case PedSettings.THyperFlightUpPose.relaxed
                    animName = HashLookup.GetString(52642, HashLookup.GetStringHandler)
                    animDict = HashLookup.GetString(13096, HashLookup.GetStringHandler)
                    animSpeed = 0.439
            End Select
            ' If the pose is not yet playing it is started and the call ends, so facing and idle
            ' wait for a later call. If it is already playing, or is cancelled without IsBlocking,
            ' only its speed is reapplied.
            playMain = (IsBlocking OrElse Not IsCancelled) AndAlso Not EntityCheck.IsPlaying(DirectCast(Target, Entity), animDict, animName, 1, EntityCheck.IsPlayingHandler)
            If playMain Then
                PedAnimator.Play(DirectCast(Target, Ped), animDict, animName, 8 * blendFactor, CType(48, Game.Animation.animFlags), False, 1, animSpeed, True, "", -8, -1, False, PedAnimator.PlayHandler)
                LastStrikeTime = Clock.GetNow(Clock.NowHandler)
                Return
            End If
            EntityAnimator.SetSpeed(DirectCast(Target, Entity), animDict, animName, animSpeed, EntityAnimator.SetSpeedHandler)
            heading = DirectionMath.Heading(Destination, DirectionMath.HeadingHandler)
            ' When IsActive and the roll succeed, the heading stored in _offset is reused.
            ' Otherwise the heading toward Destination is stored there, so a later kept heading is
            ' the last tracked one.
            keepHeading = IsActive AndAlso RandomChance.Roll(200, RandomChance.RollHandler)
            If keepHeading Then
                heading = _offset
            Else
                _offset = heading
            End If
            ' The rotation holds a fixed 80 on X and uses the chosen heading as Z.
            rotation = New Vector3(80, 0, CSng(heading))
            AttachUtil.SetRotation(DirectCast(Target, Entity), rotation, 2, True, AttachUtil.SetRotationHandler)
            idleName = HashLookup.GetString(52666, HashLookup.GetStringHandler)
            idleDict = HashLookup.GetString(13128, HashLookup.GetStringHandler)
            idleSpeed = 0.959
            ' These values are reset on every call that reaches here. The swing therefore always
            ' uses a step of 0.00025 and bounds of -0.015 and 0.015.
            [Step] = 0.00025
            SpeedThreshold = 0.015
            MinRate = -0.015
            BlendSpeed = 1
            playIdle = (IsBlocking OrElse Not IsCancelled) AndAlso Not EntityCheck.IsPlaying(DirectCast(Target, Entity), idleDict, idleName, 1, EntityCheck.IsPlayingHandler)
            If playIdle Then
                PedAnimator.Play(DirectCast(Target, Ped), idleDict, idleName, 5 * BlendSpeed * blendFactor, Game.Animation.animFlags.unk2_air, False, 1, idleSpeed, True, "", -8, -1, False, PedAnimator.PlayHandler)
                Return
            End If
            BlendSpeed = 0.5
            ' Speed2 is added to the base 0.959, so the idle rate stays close to the range 0.944
            ' to 0.974.
            EntityAnimator.SetSpeed(DirectCast(Target, Entity), idleDict, idleName, idleSpeed + Speed2, EntityAnimator.SetSpeedHandler)
            canSwing = SpeedThreshold > 0
            If Not canSwing Then Return
            factor = 0
            goingUp = (Direction = 1)
            If goingUp Then
                ' The factor uses Step over the bound being approached, 0.00025 / 0.015 ≈ 0.0167
                ' going up and ≈ -0.0167 going down.
                factor = MathUtil.Compute(0.5, MathUtil.Compute(1, [Step] / SpeedThreshold, MathUtil.FirstHandler), MathUtil.SecondHandler)
            Else
                factor = MathUtil.Compute(0.5, MathUtil.Compute(1, [Step] / MinRate, MathUtil.FirstHandler), MathUtil.SecondHandler)
            End If
            ' Intensity4 starts at 0.1 after each reversal and climbs by 0.01 per call until it
            ' reaches 1. Each swing therefore starts slowly and speeds up.
            Speed2 += [Step] * Direction * Intensity4 * factor
            canGrow = Intensity4 < 1
            If canGrow Then Intensity4 += 0.01
            ' Crossing either bound flips Direction and drops Intensity4 back to 0.1. Speed2 thus
            ' moves back and forth between MinRate and SpeedThreshold.
            aboveTop = Speed2 > SpeedThreshold
            If aboveTop Then
                Direction = -1
                Intensity4 = 0.1
                Return
            End If
            belowBottom = Speed2 < MinRate
            If belowBottom Then
                Direction = 1
                Intensity4 = 0.1
            End If
        End Sub

        ''' <summary>
        ''' Undoes UpdatePose. It acts only while a sequence is running, and it ends that sequence
        ''' by resetting Attempts.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub StopPoseAnimations()
            Dim hasAttempts As Boolean, blocked As Boolean
            hasAttempts = Attempts > 0
            If Not hasAttempts Then Return
            ' With Attempts at 0, UpdatePose returns at once and repeat calls here do nothing.
            Attempts = 0
            ' These calls stop each pose and idle animation that UpdatePose can choose, all with
            ' the value 1.5.
            AnimationPlayer.Stop(DirectCast(Target, Ped), HashLookup.GetString(52564, HashLookup.GetStringHandler), HashLookup.GetString(52512, HashLookup.GetStringHandler), 1.5, AnimationPlayer.StopHandler)
            AnimationPlayer.Stop(DirectCast(Target, Ped), HashLookup.GetString(13096, HashLookup.GetStringHandler), HashLookup.GetString(52608, HashLookup.GetStringHandler), 1.5, AnimationPlayer.StopHandler)
            AnimationPlayer.Stop(DirectCast(Target, Ped), HashLookup.GetString(13096, HashLookup.GetStringHandler), HashLookup.GetString(52666, HashLookup.GetStringHandler), 1.5, AnimationPlayer.StopHandler)
            AnimationPlayer.Stop(DirectCast(Target, Ped), HashLookup.GetString(13128, HashLookup.GetStringHandler), HashLookup.GetString(52462, HashLookup.GetStringHandler), 1.5, AnimationPlayer.StopHandler)
            AnimationPlayer.Stop(DirectCast(Target, Ped), HashLookup.GetString(13128, HashLookup.GetStringHandler), HashLookup.GetString(52666, HashLookup.GetStringHandler), 1.5, AnimationPlayer.StopHandler)
            ' The map ray cast happens only while IsActive2 is False, as the first attempt leaves
            ' it. The follow-up action is invoked only when the cast returns True.
            blocked = Not IsActive2 AndAlso RayCaster.Cast(DirectCast(Target, Entity), 2, IntersectOptions.Map, 0.5, False, RayCaster.CastHandler)
            If Not blocked Then Return
            ActionInvoker.Invoke(Me, False, False, ActionInvoker.InvokeHandler)
        End Sub

        ''' <summary>
        ''' Each present effect is stopped with True and 250 and then cleared. A second call finds
        ''' both fields Nothing and does nothing.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub StopEffects()
            Dim hasPrimary As Boolean, hasSecondary As Boolean
            hasPrimary = _primaryEffect IsNot Nothing
            If hasPrimary Then
                EffectStopper.Stop(_primaryEffect, True, 250, EffectStopper.StopHandler)
                _primaryEffect = Nothing
            End If
            hasSecondary = _secondaryEffect IsNot Nothing
            If hasSecondary Then
                EffectStopper.Stop(_secondaryEffect, True, 250, EffectStopper.StopHandler)
                _secondaryEffect = Nothing
            End If
        End Sub
    End Class
End Class
End Namespace
