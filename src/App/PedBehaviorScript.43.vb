' Computes one movement step for the ped held in Target. Three 0-to-1 ramp factors rise by fixed
' steps while their flags hold and scale the climb, side and height rates, which are clamped to
' PedSettings limits or shrink by 5% per call when idle. These rates and several decaying offsets
' (Impulse, TargetPosition2, Push) are summed into a desired velocity, and the target's velocity
' is blended halfway toward it. A second stage smooths a turn value from the change in heading and
' eases the facing toward the aim vector before applying rotation. One-shot fields (PendingRate,
' TurnBoost, ForcedAim, SkipVelocity, SkipRotation) are cleared by the step that reads them, so
' callers set them before the next update.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

#Region "Private Methods"

        Partial Friend Class PedContext

            ''' <summary>
            ''' Every ramp and decay advances by a fixed amount per call, so how fast the ped
            ''' responds depends on how often this method is called.
            ''' </summary>
            Friend Sub UpdateSteering()
                If IsActive Then
                    NativeInvoker.Invoke(CType(7856627101237848957L, Hash), New InputArgument() {NativeArgs2.Invoke(0.0, NativeArgs2.ConvertSlot)}, NativeInvoker.Native)
                End If

                ' ClimbFactor rises by 0.01 per call while IsFrozen or IsAlerted2 holds, so it
                ' takes 100 calls to reach full strength. It drops to 0 at once when both flags
                ' are clear.
                If Not IsFrozen AndAlso Not IsAlerted2 Then
                    ClimbFactor = 0
                ElseIf ClimbFactor < 1 Then
                    ClimbFactor += 0.01
                    If ClimbFactor > 1 Then ClimbFactor = 1
                End If

                ' DescentFactor rises five times faster, by 0.05 per call, and needs 20 calls to
                ' reach 1.
                If Not CanFlee AndAlso Not CanWander Then
                    DescentFactor = 0
                ElseIf DescentFactor < 1 Then
                    DescentFactor += 0.05
                    If DescentFactor > 1 Then DescentFactor = 1
                End If

                ' HeightFactor follows the same 0.05-per-call pattern, tied to IsGearSettled or
                ' IsAlerted3.
                If Not IsGearSettled AndAlso Not IsAlerted3 Then
                    HeightFactor = 0
                ElseIf HeightFactor < 1 Then
                    HeightFactor += 0.05
                    If HeightFactor > 1 Then HeightFactor = 1
                End If

                ' IsFrozen takes priority over IsAlerted2. A negative rate left from falling
                ' shrinks by 2% per call: with ClimbFactor 0.5, -10 becomes (-10+0.6)*0.98 =
                ' -9.212. The rate is capped at Sway.
                If IsFrozen Then
                    ClimbRate += 1.2 * ClimbFactor
                    If ClimbRate < 0 Then ClimbRate *= 0.98
                    If ClimbRate > CType(Config, PedSettings).Sway Then ClimbRate = CType(Config, PedSettings).Sway
                ElseIf IsAlerted2 Then
                    ' Mirror of the climb branch: the rate falls, any positive rate is damped by
                    ' 5%, and the result is floored at Shake. With neither flag set, ClimbRate
                    ' keeps its value.
                    ClimbRate -= 1 * ClimbFactor
                    If ClimbRate > 0 Then ClimbRate *= 0.95
                    If ClimbRate < CType(Config, PedSettings).Shake Then ClimbRate = CType(Config, PedSettings).Shake
                End If

                ' DescentRate is bounded by plus or minus Fade and decays toward zero when neither
                ' flag is set.
                If CanFlee Then
                    DescentRate += 2 * DescentFactor
                    If DescentRate > CType(Config, PedSettings).Fade Then DescentRate = CType(Config, PedSettings).Fade
                ElseIf CanWander Then
                    DescentRate -= 2 * DescentFactor
                    If DescentRate < CType(Config, PedSettings).Fade * -1 Then DescentRate = CType(Config, PedSettings).Fade * -1
                Else
                    DescentRate *= 0.95
                End If

                ' HeightAboveGround follows the same pattern, bounded by plus or minus Blend.
                If IsGearSettled Then
                    HeightAboveGround += 2 * HeightFactor
                    If HeightAboveGround > CType(Config, PedSettings).Blend Then HeightAboveGround = CType(Config, PedSettings).Blend
                ElseIf IsAlerted3 Then
                    HeightAboveGround -= 2 * HeightFactor
                    If HeightAboveGround < CType(Config, PedSettings).Blend * -1 Then HeightAboveGround = CType(Config, PedSettings).Blend * -1
                Else
                    HeightAboveGround *= 0.95
                End If

                ' MaxSpeed is the target's speed, made negative when position plus velocity lies
                ' nearer the current position than the point one unit along the facing. This
                ' covers backward motion and also forward speeds below 0.5 (0.3 forward gives 0.3
                ' against 0.7).
                Dim facing As Vector3 = VectorMath.Invoke(EntityPosition.Invoke(Target, EntityPosition.Orientation), VectorMath.Normalize)
                Dim projected As Vector3 = VectorOps.Invoke(EntityPosition.Invoke(Target, EntityPosition.Position), EntityPosition.Invoke(Target, EntityPosition.Velocity), VectorOps.Add)
                If VectorDistance.Invoke(projected, EntityPosition.Invoke(Target, EntityPosition.Position), VectorDistance.DistanceTo) < VectorDistance.Invoke(projected, VectorOps.Invoke(EntityPosition.Invoke(Target, EntityPosition.Position), facing, VectorOps.Add), VectorDistance.DistanceTo) Then
                    MaxSpeed = VectorDistance2.Invoke(EntityPosition.Invoke(Target, EntityPosition.Velocity), VectorDistance2.Length) * -1
                Else
                    MaxSpeed = VectorDistance2.Invoke(EntityPosition.Invoke(Target, EntityPosition.Velocity), VectorDistance2.Length)
                End If

                ' On this exit the ramps, rates and MaxSpeed are already updated, but no velocity
                ' or rotation is applied.
                If PedQuery.Invoke(Target, PedQuery.Check) Then
                    Return
                End If

                ' Side axis in world space, taken from the difference between an offset point on
                ' the target and its origin.
                Dim sideAxis As Vector3 = VectorMath.Invoke(VectorOps.Invoke(BoneOps.Invoke(Target, VectorFactory.Invoke(VectorFactory.Axis), BoneOps.OffsetToWorld), BoneOps.Invoke(Target, VectorFactory.Invoke(VectorFactory.Zero), BoneOps.OffsetToWorld), VectorOps.Subtract), VectorMath.Direction)
                Dim newVelocity As Vector3 = Offset2
                ' A non-zero TargetPosition replaces Offset2 as the base direction for this call
                ' only.
                If VectorCompare.Invoke(TargetPosition, VectorFactory.Invoke(VectorFactory.Zero), VectorCompare.NotEqual) Then
                    newVelocity = TargetPosition
                    TargetPosition = VectorFactory.Invoke(VectorFactory.Zero)
                    Velocity = newVelocity
                End If
                ' While active, roughly one call in 200 keeps the previous Velocity unless an
                ' override has just set it.
                If Not IsActive OrElse Not RandomChance.Invoke(200, RandomChance.OneIn) Then
                    Velocity = newVelocity
                End If

                ' A non-zero PendingRate replaces ClimbRate for this call only.
                Dim climb As Double = ClimbRate
                If PendingRate <> 0 Then
                    climb = PendingRate
                    PendingRate = 0
                End If

                ' Probes the map only, from the target toward one Down step below it. On a hit,
                ' downward height drift is cancelled.
                Dim groundHit As RaycastResult = RaycastProbe.Invoke(EntityPosition.Invoke(Target, EntityPosition.Position), VectorOps.Invoke(EntityPosition.Invoke(Target, EntityPosition.Position), VectorFactory.Invoke(VectorFactory.Down), VectorOps.Add), 0.2F, IntersectOptions.Map, RaycastProbe.Cast)
                If HitUtil.Invoke(groundHit, HitUtil.HasHit) Then
                    PedOps.Invoke(CType(Target, Entity), New Vector3(), PedOps.Check)
                    If HeightAboveGround < 0 Then HeightAboveGround = 0
                End If

                ' The desired velocity is Velocity*climb + Up*HeightAboveGround*0.1 +
                ' sideAxis*DescentRate*0.1. For example, climb 10, height 5 and side rate 0 give
                ' Velocity*10 plus 0.5 upward.
                Dim desired As Vector3 = VectorOps.Invoke(VectorOps.Invoke(FloatMath.Invoke(Velocity, CSng(climb), FloatMath.Scale), FloatMath.Invoke(FloatMath.Invoke(VectorFactory.Invoke(VectorFactory.Up), CSng(HeightAboveGround), FloatMath.Scale), 0.1F, FloatMath.Scale), VectorOps.Add), FloatMath.Invoke(FloatMath.Invoke(sideAxis, CSng(DescentRate), FloatMath.Scale), 0.1F, FloatMath.Scale), VectorOps.Add)

                ' Impulse pulls the desired velocity by 15% of its gap from the current velocity.
                ' It then decays 5% per call and is zeroed once its length falls below 0.01.
                If VectorCompare.Invoke(Impulse, VectorFactory.Invoke(VectorFactory.Zero), VectorCompare.NotEqual) Then
                    desired = VectorOps.Invoke(desired, FloatMath.Invoke(VectorOps.Invoke(Impulse, EntityPosition.Invoke(Target, EntityPosition.Velocity), VectorOps.Subtract), 0.15F, FloatMath.Scale), VectorOps.Add)
                    Impulse = FloatMath.Invoke(Impulse, 0.95F, FloatMath.Scale)
                    If VectorDistance2.Invoke(Impulse, VectorDistance2.Length) < 0.01 Then
                        Impulse = VectorFactory.Invoke(VectorFactory.Zero)
                    End If
                End If

                ' TargetPosition2 is added in full. Vectors longer than 0.2 decay 5% per call and
                ' snap to zero once they reach 0.2.
                desired = VectorOps.Invoke(desired, TargetPosition2, VectorOps.Add)
                If VectorDistance2.Invoke(TargetPosition2, VectorDistance2.Length) > 0.2 Then
                    TargetPosition2 = FloatMath.Invoke(TargetPosition2, 0.95F, FloatMath.Scale)
                    If VectorDistance2.Invoke(TargetPosition2, VectorDistance2.Length) <= 0.2 Then
                        TargetPosition2 = New Vector3()
                    End If
                End If

                ' Push is added every call but only starts decaying (25% per call) once more than
                ' 200 ms have passed since NextCheck.
                If VectorCompare.Invoke(Push, VectorFactory.Invoke(VectorFactory.Zero), VectorCompare.NotEqual) Then
                    desired = VectorOps.Invoke(desired, Push, VectorOps.Add)
                    Dim stamp As DateTime = Clock.Invoke(Clock.NowTarget)
                    Dim elapsed As TimeSpan = TimeMath.Invoke(stamp, NextCheck, TimeMath.SubtractCall)
                    If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 200 Then
                        Push = FloatMath.Invoke(Push, 0.75F, FloatMath.Scale)
                        If VectorDistance2.Invoke(Push, VectorDistance2.Length) < 0.01 Then
                            Push = VectorFactory.Invoke(VectorFactory.Zero)
                        End If
                    End If
                End If

                If Not SkipVelocity Then
                    ' The target's velocity moves halfway from its current value toward desired.
                    ' The next call then replaces only the vertical part with desired.Z.
                    ForceApplier2.Invoke(Me, VectorDistance2.Invoke(desired, VectorDistance2.Length), False, ForceApplier2.ApplyVelocity)
                    EntityActions.Invoke(Target, VectorOps.Invoke(EntityPosition.Invoke(CType(Target, Ped), EntityPosition.Velocity), FloatMath.Invoke(VectorOps.Invoke(desired, EntityPosition.Invoke(Target, EntityPosition.Velocity), VectorOps.Subtract), 0.5F, FloatMath.Scale), VectorOps.Add), EntityActions.SetVelocity)
                    EntityActions.Invoke(Target, New Vector3(EntityPosition.Invoke(Target, EntityPosition.Velocity).X, EntityPosition.Invoke(Target, EntityPosition.Velocity).Y, desired.Z), EntityActions.SetVelocity)
                Else
                    ' SkipVelocity suppresses velocity output for exactly one call.
                    SkipVelocity = False
                End If

                ' QueuedDirection overrides Velocity on every call until more than 100 ms have
                ' passed since QueuedTime.
                If VectorCompare.Invoke(QueuedDirection, VectorFactory.Invoke(VectorFactory.Zero), VectorCompare.NotEqual) Then
                    Velocity = VectorMath.Invoke(QueuedDirection, VectorMath.Normalize)
                    Dim stamp As DateTime = Clock.Invoke(Clock.NowTarget)
                    Dim elapsed As TimeSpan = TimeMath.Invoke(stamp, QueuedTime, TimeMath.SubtractCall)
                    If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 100 Then
                        QueuedDirection = VectorFactory.Invoke(VectorFactory.Zero)
                    End If
                End If

                ' SmoothedOffset moves halfway toward QueuedOffset each call. A single queued
                ' value of 4 gives 2, then 1, then 0.5, because QueuedOffset is cleared after each
                ' use.
                SmoothedOffset = VectorOps.Invoke(SmoothedOffset, FloatMath.Invoke(VectorOps.Invoke(QueuedOffset, SmoothedOffset, VectorOps.Subtract), 0.5F, FloatMath.Scale), VectorOps.Add)
                QueuedOffset = VectorFactory.Invoke(VectorFactory.Zero)
                Dim flatVelocity As Vector3 = NativeLerp.Invoke(Velocity, 0.0, NativeLerp.Combine)
                Dim heading As Double = DirectionMath.Invoke(Velocity, DirectionMath.Heading)
                ' Turning is scaled down at short range: Distance2 of 25 gives 0.5, and 50 or more
                ' gives full turning.
                Dim turnScale As Double = MathUtil.Invoke(1.0, Distance2 / 50.0, MathUtil.Min)
                If IsActive AndAlso RandomChance.Invoke(200, RandomChance.OneIn) Then
                    turnScale = 0
                End If
                Dim turnGain As Double = 4.0
                ' TurnBoost multiplies the gain for one call only.
                If TurnBoost > 0 Then
                    turnGain *= TurnBoost
                    TurnBoost = 0
                End If
                ' Wraps the heading change into the range -180 to 180: going from 170 to -170
                ' gives 340, which becomes -20.
                Dim headingDelta As Double = LastHeading - heading
                If headingDelta > 180.0 Then headingDelta -= 360.0
                If headingDelta < -180.0 Then headingDelta += 360.0
                ' Continuing that example: -20*4 = -80, clamped to -45, times 0.5 scale gives
                ' -22.5. Turn then moves 10% of the way toward it, from 0 to -2.25.
                Dim targetTurn As Double = MathUtil.Invoke(-45.0, MathUtil.Invoke(45.0, headingDelta * turnGain, MathUtil.Min), MathUtil.Max) * turnScale
                Turn += (targetTurn - Turn) * 0.1
                ' Turn is stored in the Y component and reaches the final rotation through
                ' AimVector.Y.
                flatVelocity.Y = CSng(Turn)
                LastHeading = heading

                AimVector = VectorOps.Invoke(flatVelocity, SmoothedOffset, VectorOps.Add)
                ' A non-zero ForcedAim replaces the computed aim for one call.
                If VectorCompare.Invoke(ForcedAim, VectorFactory.Invoke(VectorFactory.Zero), VectorCompare.NotEqual) Then
                    AimVector = ForcedAim
                    ForcedAim = VectorFactory.Invoke(VectorFactory.Zero)
                End If

                Dim aimDirection As Vector3 = VectorMath.Invoke(AimVector, VectorMath.Normalize)
                Dim facingDirection As Vector3 = VectorMath.Invoke(EntityPosition.Invoke(Target, EntityPosition.Orientation), VectorMath.Normalize)
                ' Facing moves 10% of its gap to the aim direction, scaled by LevelingSpeed, while
                ' its vertical part is copied straight from the aim.
                facingDirection = VectorOps.Invoke(facingDirection, FloatMath.Invoke(FloatMath.Invoke(VectorOps.Invoke(aimDirection, facingDirection, VectorOps.Subtract), 0.1F, FloatMath.Scale), CSng(LevelingSpeed), FloatMath.Scale), VectorOps.Add)
                facingDirection.Z = aimDirection.Z

                ' LevelingSpeed grows by 0.01 per call once more than 500 ms have passed since
                ' LastLevelTime, capped at 1.
                If LevelingSpeed < 1 Then
                    Dim stamp As DateTime = Clock.Invoke(Clock.NowTarget)
                    Dim elapsed As TimeSpan = TimeMath.Invoke(stamp, LastLevelTime, TimeMath.SubtractCall)
                    If TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 500 Then
                        LevelingSpeed += 0.01
                        If LevelingSpeed > 1 Then LevelingSpeed = 1
                    End If
                End If

                If Not IsActive Then
                    facingDirection.Z = 0
                End If

                ' Combines the eased facing with AimVector.Y, which carries Turn plus the smoothed
                ' offset unless ForcedAim replaced it.
                CurrentVelocity = NativeLerp.Invoke(facingDirection, AimVector.Y, NativeLerp.Combine)
                ' SkipRotation suppresses rotation for exactly one call.
                If Not SkipRotation Then
                    AttachUtil.Invoke(CType(Target, Entity), CurrentVelocity, 0, True, AttachUtil.Apply)
                Else
                    SkipRotation = False
                End If
            End Sub

        End Class

#End Region

    End Class
End Namespace
