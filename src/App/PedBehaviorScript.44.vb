' Moves and animates the ped held in Target. It can turn the ped toward a point, step its position
' a tenth of the way toward a destination, re-apply its horizontal velocity at most once per half
' second, stop a running action, and play fixed animation sequences. The position methods read the
' entity position, compute a fractional step and write the result back through
' AttachUtil.SetPosition. Most methods loop on GetCurrent and HasNoCurrent before acting, so their
' progress depends on what those return. RefreshPedState keeps _lastCheckTime2 between calls, and
' PlayIntroAnimation clears _animPlaying before playing, so a second call does nothing until the
' flag is set again.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            ''' <summary>
            ''' Subtracts the target's position from the destination and normalizes the result to
            ''' get a unit direction, which PedEffects.TurnToward receives with force and speed. For
            ''' example, a target at (0,0,0) and a destination of (3,4,0) give the direction
            ''' (0.6,0.8,0).
            ''' </summary>
            Friend Sub MoveToPosition(destination As Vector3, Optional force As Boolean = False, Optional speed As Double = 1.0)
                PedEffects.Invoke(Me, VectorMath.Invoke(VectorOps.Invoke(destination, EntityPosition.Invoke(Target, EntityPosition.Position), VectorOps.Subtract), VectorMath.Normalize), force, speed, PedEffects.TurnToward)
                ' The result is discarded, so this call runs only for its own effect.
                HasNoCurrent()
            End Sub

            ''' <summary>
            ''' Moves the target 0.1 × speed of the remaining offset toward the destination,
            ''' measured from its world position after VectorMath.Flatten. From (0,0,0) toward
            ''' (10,0,0), speed 1 moves it to (1,0,0) and speed 2 to (2,0,0).
            ''' </summary>
            Friend Sub SlideToPosition(destination As Vector3, Optional force As Boolean = False, Optional speed As Double = 1.0)
                Dim position As Vector3
                Dim active As Boolean
                Dim idle As Boolean
                ' With force set, only a zero Fired count decides the idle case, and IsActive2 is
                ' ignored.
                If force Then
                    idle = (Fired = 0)
                Else
                    Do While GetCurrent() IsNot Nothing
                    Loop
                    idle = Not IsActive2 AndAlso Fired = 0
                End If
                Do Until idle OrElse HasNoCurrent()
                    idle = Not IsActive2 AndAlso Fired = 0
                Loop
                If idle Then
                    ' In the idle case the destination's height is zeroed before the offset is
                    ' taken.
                    destination.Z = 0.0F
                End If
                active = IsActive2
                Do
                    If active Then
                        ' While IsActive2 is set, the destination is only stored in
                        ' TargetPosition, and the method can return here without moving the ped.
                        TargetPosition = destination
                        If GetCurrent() Is Nothing Then Return
                    End If
                    position = VectorMath.Invoke(EntityPosition.Invoke(Target, EntityPosition.WorldPosition), VectorMath.Flatten)
                Loop Until GetCurrent() Is Nothing
                position = VectorOps.Invoke(position, FloatMath.Invoke(FloatMath.Invoke(VectorOps.Invoke(destination, position, VectorOps.Subtract), 0.1F, FloatMath.Multiply), CSng(speed), FloatMath.Multiply), VectorOps.Add)
                ' The stepped position goes through NativeLerp.WithHeight with 0.0 before it is
                ' written to the entity.
                AttachUtil.Invoke(DirectCast(Target, Entity), NativeLerp.Invoke(position, 0.0, NativeLerp.WithHeight), 0, True, AttachUtil.SetPosition)
            End Sub

            ''' <summary>
            ''' Works like SlideToPosition but in full 3D, with a fixed 0.1 factor and no speed.
            ''' From (0,0,0) toward (10,0,5), one call moves the ped to (1,0,0.5).
            ''' </summary>
            Friend Sub DriftToPosition(destination As Vector3, Optional force As Boolean = False)
                Dim position As Vector3
                Dim active As Boolean
                Dim idle As Boolean
                Do
                    If force Then
                        Do Until HasNoCurrent()
                        Loop
                        idle = (Fired = 0)
                    Else
                        Do
                            If IsActive2 Then
                                idle = False
                                Exit Do
                            End If
                            If HasNoCurrent() Then
                                idle = (Fired = 0)
                                Exit Do
                            End If
                        Loop
                    End If
                    If idle Then
                        ' The idle case zeroes X here, not Z, so the drift then comes only from
                        ' the Y and Z offsets.
                        destination.X = 0.0F
                    ElseIf Not HasNoCurrent() Then
                        Continue Do
                    End If
                    active = IsActive2
                    If GetCurrent() IsNot Nothing Then Continue Do
                    ' An active ped gets only a TargetPosition update and is not moved.
                    If active Then
                        TargetPosition = destination
                        Return
                    End If
                    position = EntityPosition.Invoke(Target, EntityPosition.WorldPosition)
                    position = VectorOps.Invoke(position, FloatMath.Invoke(VectorOps.Invoke(destination, position, VectorOps.Subtract), 0.1F, FloatMath.Multiply), VectorOps.Add)
                    If GetCurrent() Is Nothing Then Exit Do
                Loop
                AttachUtil.Invoke(DirectCast(Target, Entity), position, 0, True, AttachUtil.SetPosition)
            End Sub

            ''' <summary>
            ''' Re-applies the ped's horizontal velocity, but only when at least 500 ms have passed
            ''' since the last stamp in _lastCheckTime2.
            ''' </summary>
            Friend Sub RefreshPedState()
                Dim ready As Boolean
                Dim elapsed As TimeSpan
                Dim velocity As Vector3
                Dim onFoot As Boolean
                Dim checkTime As Date
                While True
                    ' A passing CheckTarget counts as ready whatever the foot state; otherwise
                    ' only a ped on foot goes on.
                    If ConditionChecker2.Invoke(Target, ConditionChecker2.CheckTarget) Then
                        If GetCurrent() IsNot Nothing Then Continue While
                        ready = True
                    Else
                        ready = PedQuery.Invoke(Target, PedQuery.IsOnFoot)
                    End If
                    If ready Then
                        checkTime = Clock.Invoke(Clock.NowTarget)
                        If GetCurrent() IsNot Nothing Then Continue While
                        elapsed = TimeMath.Invoke(checkTime, _lastCheckTime2, TimeMath.SubtractCall)
                        ' If the last stamp was 400 ms ago, the method returns at the next check;
                        ' at 600 ms it goes on.
                        ready = TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 500.0
                    End If
                    If GetCurrent() IsNot Nothing Then Continue While
                    If Not ready Then Return
                    If Not HasNoCurrent() Then Continue While
                    Do
                        ' The stamp is renewed before the velocity is applied, so the next refresh
                        ' waits another 500 ms.
                        _lastCheckTime2 = Clock.Invoke(Clock.NowTarget)
                    Loop Until HasNoCurrent()
                    velocity = EntityPosition.Invoke(Target, EntityPosition.Velocity)
                    onFoot = PedQuery.Invoke(Target, PedQuery.IsOnFoot)
                    If onFoot Then
                        ' Turning animation control off and then on again for a ped on foot resets
                        ' it before the velocity is written.
                        AnimationControl.Invoke(Target, False, AnimationControl.SetEnabledSlot)
                        AnimationControl.Invoke(Target, True, AnimationControl.SetEnabledSlot)
                        If GetCurrent() IsNot Nothing Then Continue While
                    End If
                    ' Zeroing the vertical component keeps only horizontal motion, so (3,4,-2) is
                    ' applied as (3,4,0).
                    velocity.Z = 0.0F
                    Do While GetCurrent() IsNot Nothing
                        AnimationControl.Invoke(Target, True, AnimationControl.SetEnabledSlot)
                        If GetCurrent() IsNot Nothing Then Continue While
                        velocity.Z = 0.0F
                    Loop
                    ' ControlUtil.Update runs before the velocity is set.
                    ControlUtil.Invoke(Me, ControlUtil.Update)
                    EntityActions.Invoke(Target, velocity, EntityActions.SetVelocity)
                    Return
                End While
            End Sub

            ''' <summary>
            ''' Returns as soon as ActionCheck reports that nothing is playing; otherwise it stops
            ''' the animation on whatever BoneLookup.Resolve gives for the target.
            ''' </summary>
            Friend Sub ResetPedTask()
                Dim isPlaying As Boolean
                Do
                    isPlaying = ActionCheck.Invoke(Target, ActionCheck.IsPlaying)
                    If Not isPlaying Then Return
                    If GetCurrent() Is Nothing Then
                        ' A stop that leaves an action playing sends control back to the IsPlaying
                        ' check.
                        AnimationPlayer2.Invoke(BoneLookup.Invoke(Target, BoneLookup.Resolve), AnimationPlayer2.StopSlot)
                        If HasNoCurrent() Then Return
                    End If
                Loop
            End Sub

            Public Sub PlayIntroAnimation(Optional duration As Double = 2.0)
                Dim playing As Boolean
                Do
                    playing = _animPlaying
                Loop While GetCurrent() IsNot Nothing
                ' With _animPlaying already false the method does nothing.
                If Not playing Then Return
                Do
                    ' The flag is cleared before any animation starts, so a repeated call returns
                    ' early.
                    _animPlaying = False
                    AnimationPlayer.Invoke(DirectCast(Target, Ped), HashLookup.Invoke(50932, HashLookup.Decode), HashLookup.Invoke(50920, HashLookup.Decode), duration, AnimationPlayer.StopSlot)
                    ' _animName and _animDict must hold strings, or DirectCast throws
                    ' InvalidCastException.
                    AnimationPlayer.Invoke(DirectCast(Target, Ped), DirectCast(_animName, String), DirectCast(_animDict, String), duration, AnimationPlayer.StopSlot)
                    AnimationPlayer.Invoke(DirectCast(Target, Ped), HashLookup.Invoke(13158, HashLookup.Decode), HashLookup.Invoke(53508, HashLookup.Decode), 1.5, AnimationPlayer.StopSlot)
                    If HasNoCurrent() Then
                        AnimationPlayer.Invoke(DirectCast(Target, Ped), HashLookup.Invoke(16348, HashLookup.Decode), HashLookup.Invoke(53524, HashLookup.Decode), 1.5, AnimationPlayer.StopSlot)
                        AnimationPlayer.Invoke(DirectCast(Target, Ped), HashLookup.Invoke(16412, HashLookup.Decode), HashLookup.Invoke(53524, HashLookup.Decode), 1.5, AnimationPlayer.StopSlot)
                        If HasNoCurrent() Then Return
                    Else
                        playing = _animPlaying
                        If GetCurrent() Is Nothing AndAlso Not playing Then Return
                    End If
                Loop
            End Sub

            ''' <summary>
            ''' Each 1.5 duration and the final 2.0 wait are multiplied by scale, so scale 2 gives
            ''' 3.0 per animation and a 4.0 wait.
            ''' </summary>
            Public Sub PlayCelebration(Optional scale As Double = 1.0)
                Do
                    AnimationPlayer.Invoke(DirectCast(Target, Ped), HashLookup.Invoke(14284, HashLookup.Decode), HashLookup.Invoke(53536, HashLookup.Decode), 1.5 * scale, AnimationPlayer.StopSlot)
                    AnimationPlayer.Invoke(DirectCast(Target, Ped), HashLookup.Invoke(14284, HashLookup.Decode), HashLookup.Invoke(53568, HashLookup.Decode), 1.5 * scale, AnimationPlayer.StopSlot)
                    GetCurrent()
                    AnimationPlayer.Invoke(DirectCast(Target, Ped), HashLookup.Invoke(13256, HashLookup.Decode), HashLookup.Invoke(51972, HashLookup.Decode), 1.5 * scale, AnimationPlayer.StopSlot)
                    If HasNoCurrent() Then
                        AnimationPlayer.Invoke(DirectCast(Target, Ped), HashLookup.Invoke(13540, HashLookup.Decode), HashLookup.Invoke(20670, HashLookup.Decode), 1.5 * scale, AnimationPlayer.StopSlot)
                        If GetCurrent() Is Nothing Then
                            ' The closing FrameDelay.Wait holds the ped for the scaled time before
                            ' the method returns.
                            FrameDelay.Invoke(Me, 2.0 * scale, FrameDelay.Wait)
                            Return
                        End If
                    End If
                Loop
            End Sub

        End Class

    End Class
End Namespace
