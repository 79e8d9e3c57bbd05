' Drives a ped's approach, speed limiting, animation and movement on a PedContext. CheckApproach
' gives a single yes/no by short-circuiting many checks. PlayAnimation is meant to be called
' repeatedly: it returns False on a call where it starts a clip and True once the clips are
' running. StopAnimation undoes that state through the IsAnimating and IsHeld flags. Level bounds
' both CanRetreat and IsAdvanced.
Imports GTA
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script
    Partial Friend Class PedContext
#Region "Functions"
        ''' <summary>
        ''' Returns True at the first check that passes, so the order matters: once a check passes,
        ''' the ActionRunner.Run calls after it are not reached on that call.
        ''' </summary>
        Function CheckApproach() As Boolean
            Return ConditionChecker2.Evaluate(Me, ConditionChecker2.SelfCheck1) OrElse _
                ActionRunner.Run(Me, ActionRunner.SelfAction1) OrElse _
                ActionRunner.Run(Me, ActionRunner.SelfAction2) OrElse _
                ConditionChecker2.Evaluate(Me, ConditionChecker2.SelfCheck2) OrElse _
                Phase > 0 OrElse _
                Attempts > 0 OrElse _
                ActionRunner.Run(Data, ActionRunner.DataAction1) OrElse _
                ActionRunner.Run(Data, ActionRunner.DataAction2) OrElse _
                ConditionChecker2.Evaluate(Data, ConditionChecker2.DataCheck) OrElse _
                ConditionChecker2.Evaluate(Handle3, ConditionChecker2.HandleCheck)
        End Function
        ''' <summary>
        ''' Level 2 with a stalled engine gives True, while Level 3 gives False here and True in
        ''' IsAdvanced.
        ''' </summary>
        Function CanRetreat() As Boolean
            Return IsEngineStalled = True AndAlso Level < 3
        End Function
        Function IsAdvanced() As Boolean
            Return Level > 2
        End Function
        ''' <summary>
        ''' Outside heli mode this is always False, even when no waypoints remain.
        ''' </summary>
        Function AreWaypointsCleared() As Boolean
            If IsHeliMode Then Return GetWaypointCount(Assignments) = 0
            Return False
        End Function
        Sub SetDestination(vel As Vector3)
            Destination = vel
        End Sub
        ''' <summary>
        ''' Milliseconds since StartTime7 are divided by 1000, so 2500 ms becomes 2.5 seconds, which
        ''' is then combined with DeltaTime (1.0) through MathUtil.Combine.
        ''' </summary>
        Function GetElapsedSeconds() As Double
            Dim DeltaTime As Double = 1.0
            Dim currentTime As DateTime = Clock.GetNow(Clock.NowSource)
            Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, StartTime7, TimeMath.SubtractOp)
            Return MathUtil.Combine(DeltaTime, TimeSpanMath.GetTotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) / 1000, MathUtil.CombineOp)
        End Function
        ''' <summary>
        ''' Limits Target's horizontal speed. Z is zeroed first so vertical motion is not counted.
        ''' With velocity (6,8,3) and maxSpeed 5, the length is 10 and the new velocity is (3,4,0),
        ''' so the written vector also has no vertical part.
        ''' </summary>
        Friend Sub MoveTowardTarget(maxSpeed As Double)
            If PedQuery.Query(Target, PedQuery.QueryOp) Then Return
            Dim otherVehicleVelocity As Vector3 = EntityPosition.GetVector(Target, EntityPosition.VelocityOp)
            otherVehicleVelocity.Z = 0
            If (VectorDistance2.Length(otherVehicleVelocity, VectorDistance2.LengthOp) > maxSpeed) Then
                EntityActions.SetVector(Target, FloatMath.Multiply(VectorMath.Normalize(otherVehicleVelocity, VectorMath.NormalizeOp), CSng(maxSpeed), FloatMath.MultiplyOp), EntityActions.VelocityOp)
            End If
        End Sub
        ''' <summary>
        ''' With clip False and either SelfCheck3 failing or not paused, the ped's own clip is used.
        ''' Otherwise two fixed clips run in order: the first is pinned at time 0.375474381446838,
        ''' then the second starts and is pinned at 0.14. True is returned only once both are
        ''' playing. ratio scales the blend-in speed, so ratio 0.5 gives a blend of 4.
        ''' </summary>
        Friend Function PlayAnimation(ByVal clip As Boolean, Optional ByVal ratio As Double = 1) As Boolean
            Dim canPlay As Boolean = Not clip AndAlso (Not ConditionChecker2.Evaluate(Me, ConditionChecker2.SelfCheck3) OrElse Not IsPaused)
            If canPlay Then
                If Not EntityCheck.IsPlaying(DirectCast(Target, Entity), DirectCast(AnimDictionary, String), DirectCast(AnimName, String), 1, EntityCheck.IsPlayingOp) Then
                    PedAnimator.Play(DirectCast(Target, Ped), DirectCast(AnimDictionary, String), DirectCast(AnimName, String), 8, Global.Game.Animation.animFlags.repeat, False, 1, 0, True, "", -8, -1, False, PedAnimator.PlayOp)
                    IsAnimating = True
                    Return False
                End If
                ' The playback speed of 1 is re-applied only while grounded.
                If IsGrounded Then EntityAnimator.Apply(DirectCast(Target, Entity), DirectCast(AnimDictionary, String), DirectCast(AnimName, String), 1, EntityAnimator.SpeedOp)
                Return True
            End If
            If Not EntityCheck.IsPlaying(DirectCast(Target, Entity), HashLookup.GetString(13424, HashLookup.StringTable), HashLookup.GetString(53800, HashLookup.StringTable), 1, EntityCheck.IsPlayingOp) Then
                ' IsAnimating is set on this first stage only, which StopAnimation relies on to
                ' run.
                PedAnimator.Play(DirectCast(Target, Ped), HashLookup.GetString(13424, HashLookup.StringTable), HashLookup.GetString(53800, HashLookup.StringTable), 8 * ratio, CType(48, Global.Game.Animation.animFlags), False, 1, 0.375474381446838, True, "", -8, -1, False, PedAnimator.PlayOp)
                IsAnimating = True
                Return False
            End If
            EntityAnimator.Apply(DirectCast(Target, Entity), HashLookup.GetString(13424, HashLookup.StringTable), HashLookup.GetString(53800, HashLookup.StringTable), 0.375474381446838, EntityAnimator.TimeOp)
            If Not EntityCheck.IsPlaying(DirectCast(Target, Entity), HashLookup.GetString(13334, HashLookup.StringTable), HashLookup.GetString(53866, HashLookup.StringTable), 1, EntityCheck.IsPlayingOp) Then
                PedAnimator.Play(DirectCast(Target, Ped), HashLookup.GetString(13334, HashLookup.StringTable), HashLookup.GetString(53866, HashLookup.StringTable), 8 * ratio, Global.Game.Animation.animFlags.unk2_air, False, 1, 0.14, True, "", -8, -1, False, PedAnimator.PlayOp)
                Return False
            End If
            EntityAnimator.Apply(DirectCast(Target, Entity), HashLookup.GetString(13334, HashLookup.StringTable), HashLookup.GetString(53866, HashLookup.StringTable), 0.14, EntityAnimator.TimeOp)
            Return True
        End Function
        ''' <summary>
        ''' The IsAnimating guard makes repeated calls do nothing until an animation is started
        ''' again.
        ''' </summary>
        Friend Sub StopAnimation()
            If Not IsAnimating Then Return
            ' reset
            IsAnimating = False
            IsHeld = False
            AnimationPlayer.Stop(DirectCast(Target, Ped), DirectCast(AnimDictionary, String), DirectCast(AnimName, String), 1.5, AnimationPlayer.StopOp)
            Dim blendSpeed As Double = 1.5
            ' When IsActive2 is off, both fixed clips blend out at 10 instead of 1.5, so they end
            ' faster.
            If Not IsActive2 Then blendSpeed = 10
            AnimationPlayer.Stop(DirectCast(Target, Ped), HashLookup.GetString(13334, HashLookup.StringTable), HashLookup.GetString(53866, HashLookup.StringTable), blendSpeed, AnimationPlayer.StopOp)
            AnimationPlayer.Stop(DirectCast(Target, Ped), HashLookup.GetString(13424, HashLookup.StringTable), HashLookup.GetString(53800, HashLookup.StringTable), blendSpeed, AnimationPlayer.StopOp)
            ElapsedTime = 0
            IsDone = True
            FrameDelay.Wait(Me, 8, FrameDelay.PlayIntroAnimationOp)
        End Sub
        ''' <summary>
        ''' Uses And, not AndAlso, so both flags are always read; for Booleans the result is the
        ''' same.
        ''' </summary>
        Friend Function CanAct() As Boolean
            Return IsGrounded3 And IsPaused
        End Function
        ''' <summary>
        ''' When KeepEnt exists, Location is ignored and the radius grows with the entity's speed:
        ''' ClipRadius 80 and speed 4.6 give 84.6, rounded to 85.
        ''' </summary>
        Friend Function TryGoToPosition(ByVal Location As Vector3, ByVal KeepEnt As Entity, Optional ByVal ClipRadius As Int16 = 80, Optional UseClip As Double = 1, Optional ToKeep As Boolean = True) As Boolean
            If EntityChecks.Check(KeepEnt, EntityChecks.ExistsOp) Then
                Dim position As Vector3 = EntityPosition.GetVector(KeepEnt, EntityPosition.PositionOp)
                Dim radius As Single = ClipRadius
                Dim velocity As Vector3 = EntityPosition.GetVector(KeepEnt, EntityPosition.VelocityOp)
                Return NavigationHelper.TryGoTo(Me, position, CShort(MathUtil2.Round(radius + VectorDistance2.Length(velocity, VectorDistance2.LengthOp), MathUtil2.RoundOp)), UseClip, ToKeep, NavigationHelper.TryGoToOp)
            End If
            ' With no entity, the given Location and ClipRadius are passed through unchanged.
            Return NavigationHelper.TryGoTo(Me, Location, ClipRadius, UseClip, ToKeep, NavigationHelper.TryGoToOp)
        End Function
#End Region
#Region "Properties"
#End Region
    End Class
End Class
End Namespace
