' Steers the ped in Target toward a point, one step per call, and returns False when it gives up
' (after clearing Entities) or True when steering goes on or is skipped for now. Several time
' stamps on PedContext carry state between calls: LastCheckTime, LastResetTime, LastStrideTime,
' LastMoveCheckTime, LastTurnTime and LastJumpTime. These drive a reset after a gap, a 3000 ms
' give-up limit, stall detection and a short jump window. ElapsedTime is the speed that ramps up
' across calls, and Height2 is a smoothed vertical offset. The method must be called repeatedly,
' since most decisions compare now with stamps written on earlier calls.
Imports System.Runtime.CompilerServices
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            ''' <summary>
            ''' topSpeed is the speed ElapsedTime ramps toward; acceleration scales the per-call
            ''' ramp step; updateStance controls whether ScriptUtil.SetState is called with the
            ''' walking or climbing stance.
            ''' </summary>
            <MethodImpl(MethodImplOptions.NoInlining)>
            Friend Function ApplySteering(targetPoint As Vector3, Optional topSpeed As Short = 80, Optional acceleration As Double = 1, Optional updateStance As Boolean = True) As Boolean
                Dim climbing As Boolean
                Dim movedDistance As Double
                Dim direction As Vector3
                Dim groundOffset As Vector3
                Dim startSpeed As Double
                Dim targetSpeed As Double
                Dim heightFactor As Double
                Dim lift As Vector3
                Dim velocity As Vector3
                Dim timerExpired As Boolean
                Dim stamp As Date
                Dim elapsed As TimeSpan
                Dim sample As Vector3
                Dim groundPoint As Vector3
                Dim distance As Double
                Dim flatDistance As Double
                Dim offset As Vector3
                Dim hit As RaycastResult
                Dim stalled As Boolean

                If ActionCheck.Invoke(Target, ActionCheck.RagdollCheck) Then
                    ControlUtil.Invoke(Me, ControlUtil.Release)
                End If

                If IsDone Then
                    timerExpired = True
                Else
                    ' The gap since LastCheckTime decides the reset: for example, a last check 600
                    ' ms ago gives 600 > 500, which counts as expired, while steady calls under
                    ' 500 ms apart do not.
                    stamp = Clock.Invoke(Clock.NowTarget)
                    elapsed = TimeMath.Invoke(stamp, LastCheckTime, TimeMath.SubtractCall)
                    timerExpired = TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 500
                End If

                If timerExpired Then
                    ' Reset block: LastPosition goes back to the zero vector that later code
                    ' treats as unset, and both LastResetTime and LastStrideTime restart, so the
                    ' 3000 ms give-up window begins here.
                    IsDone = False
                    LastPosition = New Vector3()
                    If VectorDistance.Invoke(targetPoint, EntityPosition.Invoke(Target, EntityPosition.Position), VectorDistance.DistanceTo) > 1 Then
                        AudioUtil.Invoke(Me, Nothing, 20, True, 0.45, AudioUtil.PlaySound)
                    End If
                    LastResetTime = Clock.Invoke(Clock.NowTarget)
                    LastStrideTime = Clock.Invoke(Clock.NowTarget)
                End If

                ' Gives up when paused, not IsActive2, the map probe around Target hits, and
                ' ContextCheck fails.
                If IsPaused AndAlso Not IsActive2 AndAlso RayCaster.Invoke(Target, 2, IntersectOptions.Map, 0.5, False, RayCaster.Probe) AndAlso Not ConditionChecker2.Invoke(Me, ConditionChecker2.ContextCheck) Then
                    ClearEntities(Entities)
                    Return False
                End If

                ' If either check on Target passes, steering is skipped with True unless
                ' ContextCheck holds; in that case control is released and steering carries on.
                If ConditionChecker2.Invoke(Target, ConditionChecker2.PedCheck) OrElse PedQuery.Invoke(Target, PedQuery.SecondaryCheck) Then
                    If Not ConditionChecker2.Invoke(Me, ConditionChecker2.ContextCheck) Then
                        Return True
                    End If
                    ControlUtil.Invoke(Me, ControlUtil.Release)
                End If

                ' Unarmed path: Target turns toward the point at most every 500 ms and gives up
                ' 3000 ms after LastResetTime, but no velocity is applied.
                If Not IsArmed Then
                    AnimationControl.Invoke(Target, True, AnimationControl.ToggleTarget)
                    stamp = Clock.Invoke(Clock.NowTarget)
                    elapsed = TimeMath.Invoke(stamp, LastTurnTime, TimeMath.SubtractCall)
                    If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 500 Then
                        LastTurnTime = Clock.Invoke(Clock.NowTarget)
                        EntityActions.Invoke(BoneLookup.Invoke(Target, BoneLookup.Resolve), targetPoint, EntityActions.FaceTowards)
                    End If
                    stamp = Clock.Invoke(Clock.NowTarget)
                    elapsed = TimeMath.Invoke(stamp, LastResetTime, TimeMath.SubtractCall)
                    If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 3000 Then
                        EntityCleanup.Invoke(BoneLookup.Invoke(Target, BoneLookup.Resolve), EntityCleanup.ClearSlot)
                        CameraUtil.Invoke(Me, CameraUtil.Reset)
                        ClearEntities(Entities)
                        Return False
                    End If
                    Return True
                End If

                ' Refreshing LastCheckTime here keeps back-to-back calls from triggering the reset
                ' block above.
                LastCheckTime = Clock.Invoke(Clock.NowTarget)
                ' Starts at 2, so the stall test further down can only fire when the movement
                ' sample below actually ran this call and measured under 1.
                movedDistance = 2
                stamp = Clock.Invoke(Clock.NowTarget)
                elapsed = TimeMath.Invoke(stamp, LastResetTime, TimeMath.SubtractCall)
                If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 500 Then
                    ' LastPosition is seeded with the current position the first time after a
                    ' reset, since the zero vector means unset.
                    If VectorCompare.Invoke(LastPosition, New Vector3(), VectorCompare.VectorEquals) Then
                        LastPosition = EntityPosition.Invoke(Target, EntityPosition.Position)
                    End If
                    If IsPaused Then
                        stamp = Clock.Invoke(Clock.NowTarget)
                        elapsed = TimeMath.Invoke(stamp, LastMoveCheckTime, TimeMath.SubtractCall)
                        If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 500 Then
                            LastMoveCheckTime = Clock.Invoke(Clock.NowTarget)
                            sample = EntityPosition.Invoke(Target, EntityPosition.Position)
                            movedDistance = VectorDistance.Invoke(sample, LastPosition, VectorDistance.DistanceTo)
                            ' Speed of -1 appears to be the unset value here and at the final
                            ' clamp; with no movement of at least 1 for over 1500 ms since the
                            ' last stride, Target is placed at its position plus Destination and
                            ' steering gives up.
                            If Speed = -1 AndAlso movedDistance < 1 Then
                                stamp = Clock.Invoke(Clock.NowTarget)
                                elapsed = TimeMath.Invoke(stamp, LastStrideTime, TimeMath.SubtractCall)
                                If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 1500 Then
                                    ControlUtil.Invoke(Me, ControlUtil.Reset)
                                    EntityForceUtil.Invoke(Target, VectorOps.Invoke(EntityPosition.Invoke(Target, EntityPosition.Position), Destination, VectorOps.Add), False, EntityForceUtil.PlaceEntity)
                                    ClearEntities(Entities)
                                    LastPosition = EntityPosition.Invoke(Target, EntityPosition.Position)
                                    Return False
                                End If
                            Else
                                ' Any real movement, or a set Speed, counts as a stride and
                                ' restarts the stall clock.
                                LastStrideTime = Clock.Invoke(Clock.NowTarget)
                            End If
                            LastPosition = EntityPosition.Invoke(Target, EntityPosition.Position)
                        End If
                    End If
                End If

                stamp = Clock.Invoke(Clock.NowTarget)
                elapsed = TimeMath.Invoke(stamp, LastResetTime, TimeMath.SubtractCall)
                ' Continuous calls never pass through the reset block, so steering always ends
                ' 3000 ms after the last reset.
                If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 3000 Then
                    CameraUtil.Invoke(Me, CameraUtil.Reset)
                    ClearEntities(Entities)
                    Return False
                End If

                ' IsActive2 without ContextCheck only records the normalized heading and the sway
                ' from Config, which must be a PedSettings or DirectCast throws, and returns
                ' before any force is applied.
                If IsActive2 AndAlso Not ConditionChecker2.Invoke(Me, ConditionChecker2.ContextCheck) Then
                    TargetPosition = VectorMath.Invoke(VectorOps.Invoke(targetPoint, EntityPosition.Invoke(Target, EntityPosition.Position), VectorOps.Subtract), VectorMath.Normalized)
                    SwayAmount = DirectCast(Config, PedSettings).Sway
                    Return True
                End If

                If ConditionChecker2.Invoke(Me, ConditionChecker2.ContextCheck) Then
                    IsBlended = True
                    IsFalling = True
                    IsLocked = True
                End If

                climbing = IsHeld
                ' The height check runs unless the ped is both paused and passes ContextCheck.
                If Not IsPaused OrElse Not ConditionChecker2.Invoke(Me, ConditionChecker2.ContextCheck) Then
                    groundPoint = VectorMath.Invoke(VectorOps.Invoke(targetPoint, VectorFactory.Invoke(VectorFactory.WorldUp), VectorOps.Add), VectorMath.GroundPoint)
                    ' Only targets more than 2 units above groundPoint are handled here.
                    If targetPoint.Z - groundPoint.Z > 2.0F Then
                        If StepLimit > 0 Then
                            sample = EntityPosition.Invoke(Target, EntityPosition.Position)
                            distance = VectorDistance.Invoke(sample, targetPoint, VectorDistance.DistanceTo)
                            sample = EntityPosition.Invoke(Target, EntityPosition.Position)
                            flatDistance = VectorDistance.Invoke(sample, targetPoint, VectorDistance.DistanceTo2D)
                            ' Climbing is chosen when the target is steep and within StepLimit:
                            ' with distance 10 and flatDistance 6, 6 < 7 holds, so climbing starts
                            ' if StepLimit exceeds 10.
                            If flatDistance < distance * 0.7 AndAlso distance < StepLimit Then
                                climbing = True
                                ' The sound plays only on the first switch into climbing, and only
                                ' if over 1000 ms have passed since StartTime4.
                                If Not IsHeld Then
                                    IsHeld = True
                                    If IsInvincible Then
                                        stamp = Clock.Invoke(Clock.NowTarget)
                                        elapsed = TimeMath.Invoke(stamp, StartTime4, TimeMath.SubtractCall)
                                        If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 1000 Then
                                            AudioUtil.Invoke(Me, Nothing, 20, True, 0.65, AudioUtil.PlaySound)
                                        End If
                                    End If
                                End If
                            Else
                                ' A high target that is too flat or too far is pulled down to half
                                ' a unit above the ground below it.
                                targetPoint = VectorOps.Invoke(groundPoint, FloatMath.Invoke(VectorFactory.Invoke(VectorFactory.WorldUp), 0.5F, FloatMath.Multiply), VectorOps.Add)
                            End If
                        Else
                            ' With StepLimit at zero or below, a high target cannot be reached, so
                            ' steering gives up.
                            CameraUtil.Invoke(Me, CameraUtil.Reset)
                            ClearEntities(Entities)
                            Return False
                        End If
                    End If
                End If

                ' direction is the unit vector from Target toward the possibly lowered target
                ' point.
                direction = VectorMath.Invoke(VectorOps.Invoke(targetPoint, EntityPosition.Invoke(Target, EntityPosition.Position), VectorOps.Subtract), VectorMath.Normalized)
                If Not ConditionChecker2.Invoke(Me, ConditionChecker2.ContextCheck) Then
                    PedEffects.Invoke(Me, direction, False, 3.5, PedEffects.ApplySlot)
                Else
                    ' Under ContextCheck the heading is turned into an attachment offset and
                    ' stored in AttachOffset instead of going through PedEffects.
                    offset = VectorOps.Invoke(NativeLerp.Invoke(direction, 0, NativeLerp.Transform), New Vector3(-30.0F, -5.0F, -20.0F), VectorOps.Add)
                    AttachUtil.Invoke(Target, offset, 2, True, AttachUtil.Attach)
                    AttachOffset = offset
                End If

                If updateStance Then
                    If Not climbing Then
                        ScriptUtil.Invoke(Me, False, 1, ScriptUtil.SetState)
                    Else
                        ScriptUtil.Invoke(Me, True, 2, ScriptUtil.SetState)
                    End If
                End If

                groundOffset = direction
                If Not ConditionChecker2.Invoke(Me, ConditionChecker2.ContextCheck) Then
                    ' The ray runs from Target's position to a point 2 units along Primary from
                    ' the bone offset and then 3 units down, looking for map ground ahead.
                    hit = GroundRaycaster.Invoke(EntityPosition.Invoke(Target, EntityPosition.Position), VectorOps.Invoke(BoneOps.Invoke(Target, FloatMath.Invoke(VectorFactory.Invoke(VectorFactory.Primary), 2.0F, FloatMath.Multiply), BoneOps.OffsetPosition), FloatMath.Invoke(VectorFactory.Invoke(VectorFactory.Down), 3.0F, FloatMath.Multiply), VectorOps.Add), IntersectOptions.Map, GroundRaycaster.Raycast)
                    If HitUtil.Invoke(hit, HitUtil.DidHit) AndAlso Not PedQuery.Invoke(Target, PedQuery.PrimaryCheck) Then
                        ' Vertical correction is hitZ + 0.9 - posZ: with posZ 10 and hitZ 8.5 it
                        ' is -0.6, pulling the heading downward.
                        groundOffset.Z = CSng((EntityPosition.Invoke(Target, EntityPosition.Position).Z - 0.9 - DistanceHelper.Invoke(hit, DistanceHelper.HitPosition).Z) * -1)
                    End If
                End If
                ' Height2 moves 10% of the way toward the new value each call, so from 0 toward
                ' -0.6 it becomes -0.06, which damps jitter in the ground reading.
                Height2 += (groundOffset.Z - Height2) * 0.1
                groundOffset.Z = CSng(Height2)

                ' ElapsedTime of zero means no speed yet, so it is seeded from the current
                ' velocity length; when IsGrounded, it is then combined with 50 through
                ' MathUtil.Max.
                If ElapsedTime = 0 Then
                    sample = EntityPosition.Invoke(Target, EntityPosition.Velocity)
                    ElapsedTime = LerpMath.Invoke(10.0F, VectorDistance2.Invoke(sample, VectorDistance2.Length), LerpMath.Combine)
                    If IsGrounded Then
                        ElapsedTime = MathUtil.Invoke(50, ElapsedTime, MathUtil.Max)
                    End If
                End If

                startSpeed = ElapsedTime
                targetSpeed = topSpeed
                ' SpeedOverride applies to this call only and is cleared once read.
                If SpeedOverride <> 0 Then
                    targetSpeed = SpeedOverride
                    SpeedOverride = 0
                End If

                sample = EntityPosition.Invoke(Target, EntityPosition.Position)
                If VectorDistance.Invoke(sample, targetPoint, VectorDistance.DistanceTo) < 10.0F Then
                    ' Within 10 units the target speed doubles and ElapsedTime eases toward it:
                    ' topSpeed 80 gives 160, and an ElapsedTime of 60 at time scale 1 becomes 60 +
                    ' 10 = 70.
                    targetSpeed *= 2
                    ElapsedTime += (targetSpeed - ElapsedTime) * 0.1 * GlobalTimeScale
                End If

                heightFactor = 1
                If ConditionChecker2.Invoke(Me, ConditionChecker2.ContextCheck) Then
                    heightFactor = 5
                    StartTime2 = Clock.Invoke(Clock.NowTarget)
                End If

                ' lift is the heading scaled by MathUtil.Min of 5 and the start speed, then by
                ' heightFactor, which is 5 under ContextCheck.
                lift = FloatMath.Invoke(FloatMath.Invoke(groundOffset, CSng(MathUtil.Invoke(5, startSpeed, MathUtil.Min)), FloatMath.Multiply), CSng(heightFactor), FloatMath.Multiply)
                If climbing Then
                    ' When climbing, lift keeps its direction and its length is passed through
                    ' MathUtil.Min with MaxForce.
                    lift = FloatMath.Invoke(VectorMath.Invoke(lift, VectorMath.Normalized), CSng(MathUtil.Invoke(MaxForce, VectorDistance2.Invoke(lift, VectorDistance2.Length), MathUtil.Min)), FloatMath.Multiply)
                End If

                ' Raw velocity is the offset to the target times ElapsedTime and is capped at
                ' lift's length: an offset of length 2 at speed 70 gives 140, which a lift of
                ' length 5 cuts to 5.
                velocity = FloatMath.Invoke(VectorOps.Invoke(targetPoint, EntityPosition.Invoke(Target, EntityPosition.Position), VectorOps.Subtract), CSng(ElapsedTime), FloatMath.Multiply)
                If VectorDistance2.Invoke(velocity, VectorDistance2.Length) > VectorDistance2.Invoke(lift, VectorDistance2.Length) Then
                    velocity = FloatMath.Invoke(VectorMath.Invoke(velocity, VectorMath.Normalized), VectorDistance2.Invoke(lift, VectorDistance2.Length), FloatMath.Multiply)
                End If

                stamp = Clock.Invoke(Clock.NowTarget)
                elapsed = TimeMath.Invoke(stamp, LastStrideTime, TimeMath.SubtractCall)
                stalled = False
                ' A stall needs more than 300 ms since the last stride, movement under 1 from this
                ' call's sample, and a velocity length below 30.
                If Not (TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) <= 300) AndAlso Not (movedDistance >= 1) Then
                    sample = EntityPosition.Invoke(Target, EntityPosition.Velocity)
                    stalled = VectorDistance2.Invoke(sample, VectorDistance2.Length) < 30.0F
                End If
                If stalled Then
                    LastJumpTime = Clock.Invoke(Clock.NowTarget)
                End If

                stamp = Clock.Invoke(Clock.NowTarget)
                elapsed = TimeMath.Invoke(stamp, LastJumpTime, TimeMath.SubtractCall)
                ' For 700 ms after a stall, velocity becomes three units of WorldUp minus the unit
                ' heading, giving a vertical push in place of the forward one.
                If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) < 700 Then
                    velocity = VectorOps.Invoke(FloatMath.Invoke(VectorFactory.Invoke(VectorFactory.WorldUp), 3.0F, FloatMath.Multiply), VectorMath.Invoke(velocity, VectorMath.Normalized), VectorOps.Subtract)
                End If

                ' A random factor from Chance scales the final velocity, and ForceApplier2
                ' receives 1.1 times its length.
                velocity = FloatMath.Invoke(velocity, CSng(Chance.Invoke(Me, Chance.RandomFactor)), FloatMath.Multiply)
                ForceApplier2.Invoke(Me, VectorDistance2.Invoke(velocity, VectorDistance2.Length) * 1.1, False, ForceApplier2.Push)
                If Speed > -1 Then
                    ' When Speed is set, the velocity length is passed through MathUtil.Max with
                    ' Speed, keeping the heading.
                    velocity = FloatMath.Invoke(VectorMath.Invoke(velocity, VectorMath.Normalized), CSng(MathUtil.Invoke(Speed, VectorDistance2.Invoke(velocity, VectorDistance2.Length), MathUtil.Max)), FloatMath.Multiply)
                End If

                EntityActions.Invoke(Target, velocity, EntityActions.VelocityApply)
                ' ElapsedTime ramps by 0.4 × acceleration × GlobalTimeScale per call until it
                ' reaches targetSpeed; with both at 1, it goes from 0 to 80 in 200 calls.
                If ElapsedTime < targetSpeed Then
                    ElapsedTime += 0.4 * acceleration * GlobalTimeScale
                End If
                Return True
            End Function

        End Class
    End Class
End Namespace
