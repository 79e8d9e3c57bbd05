' Drives a ped's per-call pushing and climbing motion toward its Target. UpdateState3 keeps
' Counter as a count of consecutive qualifying calls, with a 500 ms hold-off after it first
' exceeds 1, and sets HasTarget. ApplyBehavior reads Counter, Intensity6 and several timestamps to
' pick one of three outcomes: yield, nudge the target over a wall, or play a looping animation
' while setting the target's velocity. ShouldRetreat reports whether Timestamp2 is under 200 ms
' old. Timestamp2 is restamped by ApplyBehavior whenever its ground or wall probes fail.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            ''' <summary>
            ''' While IsActive and under 500 ms have passed since StartTime8, the method returns at
            ''' once and Counter is left unchanged.
            ''' </summary>
            Public Sub UpdateState3()
                Dim recent As Boolean
                If IsActive Then
                    Dim currentTime As Date = ClockHelper.Invoke(ClockHelper.NowTarget)
                    Dim elapsed As TimeSpan = TimeMath.Invoke(currentTime, StartTime8, TimeMath.SubtractCall)
                    ' Example: StartTime8 stamped 300 ms ago gives 300 < 500, so the call returns
                    ' early; at 600 ms it proceeds.
                    recent = TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) < 500
                Else
                    recent = False
                End If
                If recent Then
                    Return
                End If

                Dim counting As Boolean
                If IsActive2 Then
                    counting = False
                Else
                    counting = Not PedQuery.Invoke(Target, PedQuery.CheckA)
                End If

                ' A call counts only when IsActive2 is false and PedQuery CheckA is false for
                ' Target.
                If counting Then
                    ' Counter is a Byte, so it stays at 255 once it gets there.
                    If Counter < Byte.MaxValue Then
                        Counter = CByte(Counter + 1)
                    End If
                    ' The second consecutive counting call lifts Counter to 2. From then on, each
                    ' counting call restamps StartTime8, which starts a new 500 ms hold-off when
                    ' IsActive is set, and raises HasTarget for ApplyBehavior's one-shot sound.
                    If Counter > 1 Then
                        StartTime8 = ClockHelper.Invoke(ClockHelper.NowTarget)
                        HasTarget = True
                    End If
                Else
                    ' Any non-counting call clears Counter, so it measures an unbroken run of
                    ' calls.
                    Counter = 0
                End If
            End Sub

            ''' <summary>
            ''' Timestamp2 is stamped in ApplyBehavior when the ground probe misses or the wall
            ''' proves too tall, so this stays true for 200 ms after either event.
            ''' </summary>
            Public Function ShouldRetreat() As Boolean
                Dim currentTime As Date = ClockHelper.Invoke(ClockHelper.NowTarget)
                Dim elapsed As TimeSpan = TimeMath.Invoke(currentTime, Timestamp2, TimeMath.SubtractCall)
                Return TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) < 200
            End Function

            ''' <summary>
            ''' Returns without doing anything while Fired is positive. Most later exits call
            ''' ScriptBinder Yield before returning.
            ''' </summary>
            Friend Sub ApplyBehavior()
                If Fired > 0 Then
                    Return
                End If

                PromptApi.Invoke(Me, PromptApi.ActionA)
                If Not IsArmed Then
                    ScriptBinder.Invoke(Me, ScriptBinder.Yield)
                    Return
                End If

                ' Only Level 0 or 1 gets past this point.
                If Level <> 0 AndAlso Level <> 1 Then
                    ScriptBinder.Invoke(Me, ScriptBinder.Yield)
                    Return
                End If

                Dim count As Integer = Counter
                Dim currentTime As Date = ClockHelper.Invoke(ClockHelper.NowTarget)
                Dim sinceDeadline As TimeSpan = TimeMath.Invoke(currentTime, Deadline2, TimeMath.SubtractCall)
                ' For 200 ms after Deadline2, only the local count is replaced. Counter keeps its
                ' value, but the speed and push scaling below use the replaced value.
                If TimeSpanMath.Invoke(sinceDeadline, TimeSpanMath.TotalMillisecondsSlot) < 200 Then
                    count = IntMath.Invoke(2, count, IntMath.Select)
                End If

                Dim engaged As Boolean = False
                ' Engagement needs count above 1, the AttackFlags check with 500 to be false, and
                ' IsSheltered false.
                If count > 1 Then
                    If Not ActionRunner.Invoke(Me, ActionRunner.ActionA) OrElse ActionRunner.Invoke(Me, ActionRunner.ActionB) Then
                        If Not AttackFlags.Invoke(Me, 500, AttackFlags.CheckA) Then
                            engaged = Not IsSheltered
                        End If
                    End If
                End If

                ' While disengaged, Intensity6 decays by 0.01 per call and is clamped at 0.
                ' Example: 0.005 becomes -0.005, then 0. Counter is cleared only when sheltered.
                If Not engaged Then
                    ScriptBinder.Invoke(Me, ScriptBinder.Yield)
                    If IsSheltered Then
                        Counter = 0
                    End If
                    If Intensity6 > 0 Then
                        Intensity6 -= 0.01
                        If Intensity6 < 0 Then
                            Intensity6 = 0
                        End If
                    End If
                    Return
                End If

                Dim skip As Boolean
                ' Runs only if at least one of the four flags holds, and even then stops when
                ' IsActive2 or either check is true.
                If IsFrozen OrElse IsAlerted2 OrElse CanFlee OrElse CanWander Then
                    skip = IsActive2 OrElse PedQuery.Invoke(Target, PedQuery.CheckA) OrElse ConditionChecker2.Invoke(Me, ConditionChecker2.CheckA)
                Else
                    skip = True
                End If
                If skip Then
                    ScriptBinder.Invoke(Me, ScriptBinder.Yield)
                    Return
                End If

                If Not ActionCheck.Invoke(Data, ActionCheck.CheckA) Then
                    DirectCast(DirectCast(Data, Grabbing.GrabController).Actor, Grabbing.GrabController.GrabAnimator).IsGrabActive = True
                End If

                If ConditionChecker2.Invoke(Target, ConditionChecker2.CheckB) OrElse PedQuery.Invoke(Target, PedQuery.CheckB) Then
                    Return
                End If

                ' HasTimer is set before probing and stays set on every return path below.
                HasTimer = True
                Dim point As Vector3 = Position
                Dim direction As Vector3 = VectorFactory.Invoke(VectorFactory.Primary)
                If Not IsFrozen AndAlso IsAlerted2 Then
                    direction = VectorFactory.Invoke(VectorFactory.Secondary)
                End If

                ' Ground probe: from the target's position to a point 2 units along direction in
                ' the target's own frame, then 6 units down. Example: direction (0,1,0) ends 2
                ' ahead and 6 below.
                Dim hit As RaycastResult = GroundRaycaster.Invoke(PositionReader.Invoke(Target, PositionReader.Position), VectorOps.Invoke(BoneOps.Invoke(Target, FloatMath.Invoke(direction, 2.0F, FloatMath.Multiply), BoneOps.OffsetToWorld), FloatMath.Invoke(VectorFactory.Invoke(VectorFactory.Down), 6.0F, FloatMath.Multiply), VectorOps.Add), IntersectOptions.Map, GroundRaycaster.Cast)
                ' With no ground found, Timestamp2 is stamped so ShouldRetreat turns true for the
                ' next 200 ms.
                If Not HitUtil.Invoke(hit, HitUtil.DidHit) Then
                    ScriptBinder.Invoke(Me, ScriptBinder.Yield)
                    FrameDelay.Invoke(Me, 8.0, FrameDelay.Wait)
                    Timestamp2 = ClockHelper.Invoke(ClockHelper.NowTarget)
                    Return
                End If

                ' Z becomes the ground's height relative to the target, offset by 0.9 and negated.
                ' Example: target Z 10 and hit Z 8.6 give (10-0.9-8.6)*-1 = -0.5. After
                ' normalizing with Position's X and Y, only Z is kept.
                point.Z = CSng((PositionReader.Invoke(Target, PositionReader.Position).Z - 0.9 - DistanceHelper.Invoke(hit, DistanceHelper.HitPosition).Z) * -1.0)
                point.Z = VectorMath.Invoke(point, VectorMath.Normalize).Z

                ' Forward wall probe along 1.25 times Position, which ignores Target. If it hits,
                ' a second probe shifted one Up unit tests whether the wall continues higher.
                hit = Raycaster.Invoke(PositionReader.Invoke(Target, PositionReader.Position), VectorOps.Invoke(PositionReader.Invoke(Target, PositionReader.Position), FloatMath.Invoke(Position, 1.25F, FloatMath.Multiply), VectorOps.Add), IntersectOptions.Map, DirectCast(Target, Entity), Raycaster.Cast)
                If HitUtil.Invoke(hit, HitUtil.DidHit) Then
                    Dim wallPoint As Vector3 = DistanceHelper.Invoke(hit, DistanceHelper.HitPosition)
                    hit = Raycaster.Invoke(VectorOps.Invoke(PositionReader.Invoke(Target, PositionReader.Position), VectorFactory.Invoke(VectorFactory.Up), VectorOps.Add), VectorOps.Invoke(VectorOps.Invoke(PositionReader.Invoke(Target, PositionReader.Position), FloatMath.Invoke(Position, 1.25F, FloatMath.Multiply), VectorOps.Add), VectorFactory.Invoke(VectorFactory.Up), VectorOps.Add), IntersectOptions.Map, DirectCast(Target, Entity), Raycaster.Cast)
                    If HitUtil.Invoke(hit, HitUtil.DidHit) Then
                        ' When both probes hit and CheckC passes, half the vector from the target
                        ' to a point one Up above the wall hit (pulled back by 0.5 times Position)
                        ' is added to the current velocity.
                        If ConditionChecker2.Invoke(Me, ConditionChecker2.CheckC) Then
                            Dim climbPoint As Vector3 = VectorOps.Invoke(VectorOps.Invoke(wallPoint, VectorFactory.Invoke(VectorFactory.Up), VectorOps.Add), FloatMath.Invoke(Position, 0.5F, FloatMath.Multiply), VectorOps.Subtract)
                            EntityActions.Invoke(Target, VectorOps.Invoke(PositionReader.Invoke(DirectCast(Target, Ped), PositionReader.Velocity), FloatMath.Invoke(VectorOps.Invoke(climbPoint, PositionReader.Invoke(Target, PositionReader.Position), VectorOps.Subtract), 0.5F, FloatMath.Multiply), VectorOps.Add), EntityActions.SetVelocity)
                            PromptApi.Invoke(Me, PromptApi.ActionB)
                            PromptApi.Invoke(Me, PromptApi.ActionC)
                            Return
                        End If
                        ScriptBinder.Invoke(Me, ScriptBinder.Yield)
                        Timestamp2 = ClockHelper.Invoke(ClockHelper.NowTarget)
                        Return
                    End If
                End If

                If PedQuery.Invoke(Target, PedQuery.CheckC) Then
                    ControlUtil.Invoke(Me, ControlUtil.ActionA)
                End If
                PromptApi.Invoke(Me, PromptApi.ActionD)

                ' When Phase2 is 0, the handle is released and IsAiming is set. A later call with
                ' Counter above 1 then starts the effect once and clears IsAiming.
                If Phase2 = 0 Then
                    HandleRelease.Invoke(Phase2, HandleRelease.Release)
                    IsAiming = True
                ElseIf Counter > 1 AndAlso IsAiming Then
                    IsAiming = False
                    EffectStarter.Invoke(Phase2, TextTable.Invoke(52686, TextTable.LookupSlot), DirectCast(Target, Entity), TextTable.Invoke(52720, TextTable.LookupSlot), EffectStarter.Start)
                End If

                Dim velocity As Vector3 = PositionReader.Invoke(Target, PositionReader.Velocity)
                ' Height2 moves toward point.Z by a fraction of at least 0.2, derived through
                ' LerpMath from the speed over 200. Example: at 0.2, Height2 0 and target -0.5
                ' give -0.1.
                Height2 += (point.Z - Height2) * MathUtil.Invoke(0.2, LerpMath.Invoke(1.0F, VectorDistance2.Invoke(velocity, VectorDistance2.Length) / 200.0F, LerpMath.Apply), MathUtil.Max)
                point.Z = CSng(Height2)

                ' If the animation is not yet playing, it is started and the call ends, so the
                ' velocity push begins on a later call.
                If Not EntityCheck.Invoke(DirectCast(Target, Entity), DirectCast(AnimDictionary2, String), DirectCast(AnimDict3, String), 1.0, EntityCheck.AnimPlayingSlot) Then
                    PedAnimator.Invoke(DirectCast(Target, Ped), DirectCast(AnimDictionary2, String), DirectCast(AnimDict3, String), 8.0, PedAnimations.animFlags.repeat, False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.PlayAnimSlot)
                    Return
                End If

                Dim turn As Double = 0
                If Not IsFrozen AndAlso Not IsAlerted2 Then
                    turn *= 1.9
                ElseIf IsAlerted2 Then
                    turn *= -1.0
                End If
                TargetBlend = turn

                ' Blend closes 10% of the gap each call. Example: from 0 toward 1 it becomes 0.1,
                ' then 0.19.
                Blend += (TargetBlend - Blend) * 0.1
                Dim sideStep As Vector3 = GeometryHelper.Invoke(HeadingGetter.Invoke(Target, HeadingGetter.Heading) + Blend, GeometryHelper.DirectionFromHeading)

                ' Example: count 3 and Intensity6 0.5 give 1.1 + 2*0.2*0.5 = 1.3. A Distance of -1
                ' or less leaves this uncapped.
                Dim animSpeed As Double = 1.1 + (count - 1) * 0.2 * 1.0 * Intensity6
                If Distance > -1 Then
                    animSpeed = MathUtil.Invoke(Distance, animSpeed, MathUtil.Min)
                End If
                EntityAnimator.Invoke(DirectCast(Target, Entity), DirectCast(AnimDictionary2, String), DirectCast(AnimDict3, String), animSpeed, EntityAnimator.AnimSpeedSet)

                Dim flat As Vector3 = point
                flat.Z = 0
                ' attachOffset uses AimPoint before its update. AimPoint then moves 5% toward
                ' (-15*Damage, 0, 0). Example: Damage 1 from zero gives X -0.75.
                Dim attachOffset As Vector3 = VectorOps.Invoke(NativeLerp.Invoke(flat, 0.0, NativeLerp.Apply), AimPoint, VectorOps.Add)
                AimPoint = VectorOps.Invoke(AimPoint, FloatMath.Invoke(VectorOps.Invoke(New Vector3(CSng(-15.0 * DirectCast(Config, PedSettings).Damage), 0.0F, 0.0F), AimPoint, VectorOps.Subtract), 0.05F, FloatMath.Multiply), VectorOps.Add)
                AttachUtil.Invoke(DirectCast(Target, Entity), attachOffset, 2, True, AttachUtil.Apply)

                point = VectorMath.Invoke(VectorOps.Invoke(point, sideStep, VectorOps.Add), VectorMath.Normalize)

                ' Increment is added only while Counter is above 1, and EndTime is stamped in that
                ' case.
                Dim factor As Double = Offset
                If Counter > 1 Then
                    factor += Increment
                    EndTime = ClockHelper.Invoke(ClockHelper.NowTarget)
                End If

                ' push is point times factor, count-1, 2, Intensity6 and the random factor. With
                ' count 1 or Intensity6 0 it is the zero vector.
                Dim push As Vector3 = FloatMath.Invoke(FloatMath.Invoke(FloatMath.Invoke(FloatMath.Invoke(FloatMath.Invoke(point, CSng(factor), FloatMath.Multiply), count - 1, FloatMath.Multiply), 2.0F, FloatMath.Multiply), CSng(Intensity6), FloatMath.Multiply), CSng(Chance.Invoke(Me, Chance.RandomFactor)), FloatMath.Multiply)
                ' A Speed above -1 caps push's length and keeps its direction.
                If Speed > -1 Then
                    push = FloatMath.Invoke(VectorMath.Invoke(push, VectorMath.Normalize), CSng(MathUtil.Invoke(Speed, VectorDistance2.Invoke(push, VectorDistance2.Length), MathUtil.Min)), FloatMath.Multiply)
                End If
                EntityActions.Invoke(Target, push, EntityActions.SetVelocity)

                ' HasTarget, raised in UpdateState3, makes the sound play once per raise.
                If HasTarget Then
                    HasTarget = False
                    AudioUtil.Invoke(Me, Nothing, 20, False, 1.0, AudioUtil.PlaySound)
                End If

                ' Intensity6 ramps by 0.02 per engaged call and is capped at 1, so going from 0 to
                ' full takes 50 calls, while decay back to 0 takes 100.
                If Intensity6 < 1 Then
                    Intensity6 += 0.02
                    If Intensity6 > 1 Then
                        Intensity6 = 1
                    End If
                End If
            End Sub

        End Class
    End Class
End Namespace
