Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Friend Class IdleBehavior
                Inherits StateBase

                ''' <summary>
                ''' Calls Holder30 first, then does its own teardown only if the behavior had left
                ''' Level 0, so calling Halt on an idle behavior touches nothing else.
                ''' </summary>
                Public Overrides Sub Halt(value As Boolean)
                    Holder30.Invoke(Me, value, Holder30.Holder30Slot02)
                    If Level > 0 Then
                        ' Level drops to 0 before the animation is stopped, so a second Halt skips
                        ' this block and never issues the stop twice.
                        Level = 0
                        Holder12.Invoke(Context, Holder12.Holder12Slot07)
                        ' Stops the animation named by the two looked-up strings on the ped
                        ' handle, passing 1.5 as the stop argument.
                        AnimationPlayer.Stop(CType(_pedHandle, GTA.Ped), HashLookup.GetString(13334, HashLookup.Table), HashLookup.GetString(97244, HashLookup.Table), 1.5, AnimationPlayer.StopHandler)
                    End If
                End Sub

            End Class

            Partial Friend Class CombatBehavior
                Inherits StateBase

                ''' <summary>
                ''' Start time of the current stage. Levels above 1 compare it against the 2000 ms
                ''' watchdog, Level 4 against its 300 ms hold and Level 8 against its 400 ms
                ''' timeout.
                ''' </summary>
                Private _lastTickTime As DateTime
                ''' <summary>
                ''' Re-read from the owning PedContext's Target at the start of every UpdateTarget
                ''' instead of being kept from Restart.
                ''' </summary>
                Private _ped As Object
                ''' <summary>
                ''' Set only on entering Level 7 and read only by IsOverdue.
                ''' </summary>
                Private _lastSwitchTime As DateTime

                ''' <summary>
                ''' Passes owner and startLevel to StateBase unchanged, then runs the two
                ''' Diagnostics2 handlers in order.
                ''' </summary>
                Public Sub New(owner As PedContext, Optional startLevel As Integer = -1)
                    MyBase.New(owner, startLevel)
                    Diagnostics2.Run(Diagnostics2.FirstHandler)
                    Diagnostics2.Run(Diagnostics2.SecondHandler)
                End Sub

                Public Overrides Sub Restart(target As GTA.Entity, Optional offset As GTA.Math.Vector3 = Nothing)
                    ' Ignored unless the behavior is at Level 0 and the target passes
                    ' EntityChecks, so a Restart during a running sequence changes nothing.
                    If Level = 0 AndAlso EntityChecks.IsValid(target, EntityChecks.IsValidHandler) Then
                        Level = 1
                        IsFleeing = False
                        IsInterrupted = False
                        HeldEntity = target
                        ' Offset is zeroed here and only set again on entering Level 7.
                        Me.Offset = New GTA.Math.Vector3()
                        CType(Context, PedContext).IsStarted = True
                        ' Starts the stage timer even though Level 1 itself has no watchdog; the
                        ' timer is reset again on reaching Level 2.
                        _lastTickTime = Clock.GetNow(Clock.NowHandler)
                    End If
                End Sub

                ''' <summary>
                ''' True from Level 1 on, so it also covers the approach stage, unlike IsRunning.
                ''' </summary>
                Public Function IsEngaged() As Boolean
                    Return Level > 0
                End Function

                Public Overrides Function IsOverdue() As Boolean
                    ' Only Level 8 passes the Level > 7 test. For example, with Priority 500 this
                    ' returns True once more than 500 ms have passed since Level 7 began.
                    If Level > 7 AndAlso TimeSpanMath.TotalMilliseconds(TimeMath.Subtract(Clock.GetNow(Clock.NowHandler), _lastSwitchTime, TimeMath.SubtractHandler), TimeSpanMath.TotalMillisecondsHandler) > Priority Then
                        Return True
                    End If
                    Return False
                End Function

                Public Overrides Function IsRunning() As Boolean
                    ' Level 1 is excluded, so the approach stage counts as engaged but not
                    ' running.
                    Return Level > 1
                End Function

                ''' <summary>
                ''' Advances the state machine by at most one stage per call, with each ElseIf
                ''' branch handling exactly one Level.
                ''' </summary>
                Public Overrides Sub UpdateTarget()
                    Holder12.Invoke(Me, Holder12.Holder12Slot18)
                    _ped = CType(Context, PedContext).Target
                    ' Before any Level is examined, the sequence ends through Holder30 with True
                    ' if PedQuery.Test holds or ActionCheck reports the ped not busy.
                    If PedQuery.Test(_ped, PedQuery.TestHandler) OrElse Not ActionCheck.IsBusy(_ped, ActionCheck.IsBusyHandler) Then
                        Holder30.Invoke(Me, True, Holder30.Holder30Slot06)
                        Return
                    End If

                    ' An unarmed behavior does nothing more after the checks above.
                    If Level <= 0 Then Return

                    If Level > 1 Then
                        ' Watchdog: every stage from 2 on must move to the next stage within 2000
                        ' ms, because each stage change resets _lastTickTime. Otherwise the
                        ' sequence ends through Holder30 with True.
                        If TimeSpanMath.TotalMilliseconds(TimeMath.Subtract(Clock.GetNow(Clock.NowHandler), _lastTickTime, TimeMath.SubtractHandler), TimeSpanMath.TotalMillisecondsHandler) > 2000.0 Then
                            Holder30.Invoke(Me, True, Holder30.Holder30Slot06)
                            Return
                        End If

                        ' Only Levels 2 to 6 attach the ped, using a normalized direction passed
                        ' through NativeLerp with its Z lowered by 20.
                        If Level < 7 Then
                            Dim lift As GTA.Math.Vector3 = NativeLerp.Apply(VectorMath.Normalize(VectorOps.Combine(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), EntityPosition.Read(_ped, EntityPosition.PositionHandler), VectorOps.DifferenceHandler), VectorMath.NormalizeHandler), 0.0, NativeLerp.ApplyHandler)
                            If Level < 7 Then
                                lift.Z -= 20.0F
                            Else
                                lift.Z += 75.0F
                            End If
                            AttachUtil.Attach(CType(_ped, GTA.Entity), lift, 2, True, AttachUtil.AttachHandler)
                        End If

                        ' Both context flags are raised on every tick from Level 2 on, not just
                        ' once.
                        CType(Context, PedContext).IsBlended = True
                        CType(Context, PedContext).IsCalm = True

                        ' From Level 5 on, EndTime is pushed forward every tick, so it holds the
                        ' time of the last tick at Level 5 or above.
                        If Level > 4 Then
                            CType(Context, PedContext).EndTime = Clock.GetNow(Clock.NowHandler)
                        End If

                        If Level < 5 Then
                            ' Levels 2 to 4 set the ped's velocity to this vector multiplied by
                            ' the Holder26 value from the context. The vector is the normalized
                            ' difference of the ped position and the Holder24 point times 10, plus
                            ' HeldEntity's velocity times 0.1, plus up times 1.5.
                            EntityActions.SetVector(_ped, FloatMath.Scale(VectorOps.Combine(VectorOps.Combine(FloatMath.Scale(VectorMath.Normalize(VectorOps.Combine(EntityPosition.Read(_ped, EntityPosition.PositionHandler), Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), VectorOps.DifferenceHandler), VectorMath.NormalizeHandler), 10.0F, FloatMath.ScaleHandler), FloatMath.Scale(EntityPosition.Read(HeldEntity, EntityPosition.VelocityHandler), 0.1F, FloatMath.ScaleHandler), VectorOps.SumHandler), FloatMath.Scale(VectorFactory.Create(VectorFactory.UpVector), 1.5F, FloatMath.ScaleHandler), VectorOps.SumHandler), CSng(Holder26.Invoke(Context, Holder26.Holder26Slot02)), FloatMath.ScaleHandler), EntityActions.SetVelocityHandler)
                            ' Passes 1.1 times the ped's new speed. For example, a speed of 5
                            ' gives 5.5.
                            ForceApplier2.Apply(Context, VectorDistance2.Length(EntityPosition.Read(_ped, EntityPosition.VelocityHandler), VectorDistance2.LengthHandler) * 1.1, False, ForceApplier2.ApplyHandler)
                        End If
                    End If

                    If Level = 1 Then
                        ' Level 1 has no watchdog, so it can last any number of ticks while
                        ' Holder19 keeps returning True and HeldEntity stays beyond 55.
                        If Not NativeVisibility.IsWithin(Context, CType(HeldEntity, GTA.Entity), 55.0, NativeVisibility.IsWithinHandler) Then
                            If Not Holder19.Invoke(Context, Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), CType(HeldEntity, GTA.Entity), 80, 1.0, True, Holder19.Holder19Slot01) Then
                                Holder30.Invoke(Me, True, Holder30.Holder30Slot06)
                            End If
                        Else
                            ' On coming within 55, the sequence moves to Level 2, calls the
                            ' context's Holder12 slot, waits 20 through FrameDelay, and only then
                            ' restarts the stage timer.
                            Level = 2
                            Holder12.Invoke(Context, Holder12.Holder12Slot07)
                            FrameDelay.Wait(Context, 20.0, FrameDelay.WaitHandler)
                            _lastTickTime = Clock.GetNow(Clock.NowHandler)
                        End If
                    ElseIf Level = 2 Then
                        ' While HasReached reports false at 1.0, the animation is played again
                        ' each tick at twice the context's BlendSpeed.
                        If Not EntityCheck.HasReached(CType(_ped, GTA.Entity), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 1.0, EntityCheck.HasReachedHandler) Then
                            PedAnimator.Play(CType(_ped, GTA.Ped), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 2.0 * CType(Context, PedContext).BlendSpeed, Game.Animation.animFlags.unk2_air, False, 1.0, 0.0605354329943657, True, "", -8.0, -1, False, PedAnimator.PlayHandler)
                        Else
                            ' Once reached, the animation speed is set to the context's
                            ' BlendTarget.
                            Level = 3
                            EntityAnimator.SetSpeed(CType(_ped, GTA.Entity), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 1.0 * CType(Context, PedContext).BlendTarget, EntityAnimator.SetSpeedHandler)
                            _lastTickTime = Clock.GetNow(Clock.NowHandler)
                        End If
                    ElseIf Level = 3 Then
                        ' Moves on as soon as HasReached reports false at 0.0905. The speed drops
                        ' to 0.01 of BlendTarget, which nearly holds the animation for Level 4.
                        If Not EntityCheck.HasReached(CType(_ped, GTA.Entity), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 0.0905354329943657, EntityCheck.HasReachedHandler) Then
                            Level = 4
                            EntityAnimator.SetSpeed(CType(_ped, GTA.Entity), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 0.01 * CType(Context, PedContext).BlendTarget, EntityAnimator.SetSpeedHandler)
                            _lastTickTime = Clock.GetNow(Clock.NowHandler)
                        End If
                    ElseIf Level = 4 Then
                        ' Level 4 only waits: after 300 ms it plays audio on HeldEntity and moves
                        ' to Level 5.
                        Dim holdTime As Short = 300
                        If TimeSpanMath.TotalMilliseconds(TimeMath.Subtract(Clock.GetNow(Clock.NowHandler), _lastTickTime, TimeMath.SubtractHandler), TimeSpanMath.TotalMillisecondsHandler) > holdTime Then
                            Level = 5
                            AudioUtil.Play(Context, CType(HeldEntity, GTA.Entity), 20, False, 1.0, AudioUtil.PlayHandler)
                            _lastTickTime = Clock.GetNow(Clock.NowHandler)
                        End If
                    ElseIf Level = 5 Then
                        ' Levels 5 and 6 set the ped's velocity directly to 20 times the
                        ' difference of the Holder24 point and the ped position, times the
                        ' Holder26 value.
                        EntityActions.SetVector(_ped, FloatMath.Scale(FloatMath.Scale(VectorOps.Combine(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), EntityPosition.Read(_ped, EntityPosition.PositionHandler), VectorOps.DifferenceHandler), 20.0F, FloatMath.ScaleHandler), CSng(Holder26.Invoke(Context, Holder26.Holder26Slot02)), FloatMath.ScaleHandler), EntityActions.SetVelocityHandler)
                        ForceApplier2.Apply(Context, VectorDistance2.Length(EntityPosition.Read(_ped, EntityPosition.VelocityHandler), VectorDistance2.LengthHandler) * 1.1, False, ForceApplier2.ApplyHandler)
                        ' Reaching within 4 of HeldEntity moves the sequence to Level 6, with the
                        ' animation at 1.75 of BlendTarget.
                        If NativeVisibility.IsWithin(Context, CType(HeldEntity, GTA.Entity), 4.0, NativeVisibility.IsWithinHandler) Then
                            Level = 6
                            EntityAnimator.SetSpeed(CType(_ped, GTA.Entity), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 1.75 * CType(Context, PedContext).BlendTarget, EntityAnimator.SetSpeedHandler)
                            _lastTickTime = Clock.GetNow(Clock.NowHandler)
                        End If
                    ElseIf Level = 6 Then
                        EntityActions.SetVector(_ped, FloatMath.Scale(FloatMath.Scale(VectorOps.Combine(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), EntityPosition.Read(_ped, EntityPosition.PositionHandler), VectorOps.DifferenceHandler), 20.0F, FloatMath.ScaleHandler), CSng(Holder26.Invoke(Context, Holder26.Holder26Slot02)), FloatMath.ScaleHandler), EntityActions.SetVelocityHandler)
                        ForceApplier2.Apply(Context, VectorDistance2.Length(EntityPosition.Read(_ped, EntityPosition.VelocityHandler), VectorDistance2.LengthHandler) * 1.1, False, ForceApplier2.ApplyHandler)
                        ' Set when HasReached reports false at 0.2205. It then forces the Level 7
                        ' switch even if HeldEntity is still beyond 2.
                        Dim slowed As Boolean = False
                        If Not EntityCheck.HasReached(CType(_ped, GTA.Entity), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 0.220535432994366, EntityCheck.HasReachedHandler) Then
                            EntityAnimator.SetSpeed(CType(_ped, GTA.Entity), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 0.1, EntityAnimator.SetSpeedHandler)
                            slowed = True
                        End If
                        If NativeVisibility.IsWithin(Context, CType(HeldEntity, GTA.Entity), 2.0, NativeVisibility.IsWithinHandler) OrElse slowed Then
                            Level = 7
                            ' Offset becomes HeldEntity's bone offset at the ped's position,
                            ' scaled by 1.15.
                            Offset = FloatMath.Scale(BoneOps.GetOffset(HeldEntity, EntityPosition.Read(_ped, EntityPosition.PositionHandler), BoneOps.GetOffsetHandler), 1.15F, FloatMath.ScaleHandler)
                            EntityAnimator.SetSpeed(CType(_ped, GTA.Entity), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 1.5 * CType(Context, PedContext).BlendTarget, EntityAnimator.SetSpeedHandler)
                            ' The normalized direction gets 0.1 added to Z before it goes to
                            ' Holder31.
                            Dim direction As GTA.Math.Vector3 = VectorMath.Normalize(VectorOps.Combine(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), EntityPosition.Read(_ped, EntityPosition.PositionHandler), VectorOps.DifferenceHandler), VectorMath.NormalizeHandler)
                            direction.Z += 0.1
                            Dim power As Double = 1.0
                            Dim paletteIndex As Integer = CType(CType(Context, PedContext).Config, PedSettings).PaletteIndex
                            FollowTasks.Start(Context, CType(HeldEntity, GTA.Entity), Not IsLocked, FollowTasks.StartHandler)
                            HotkeyBinder.Bind(Me, 200, HotkeyBinder.iff)
                            ' With power 1.0, the value passed is 12 × 1 × 5 = 60, together with
                            ' the palette index from the context's PedSettings.
                            Holder31.Invoke(Context, CType(HeldEntity, GTA.Entity), direction, 12.0 * power * 5.0, paletteIndex, 1.0, 0.0, 1.0, Holder31.Holder31Slot01)
                            ' The push strength is 0.1 times JumpHeight; for example, a JumpHeight
                            ' of 10 gives 1.0. It is applied at the ped position with 20 as the
                            ' range argument.
                            AreaPush.Push(2, 0.1 * CType(CType(Context, PedContext).Config, PedSettings).JumpHeight, EntityPosition.Read(_ped, EntityPosition.PositionHandler), 20.0, AreaPush.PushHandler)
                            NativeCover.Apply(Context, CType(HeldEntity, GTA.Entity), NativeCover.ApplyHandler)
                            ' Both clocks start here, so IsOverdue and the Level 8 timeout measure
                            ' from the same moment.
                            _lastSwitchTime = Clock.GetNow(Clock.NowHandler)
                            _lastTickTime = Clock.GetNow(Clock.NowHandler)
                        End If
                    ElseIf Level = 7 Then
                        ' Moves to Level 8 once HasReached reports false at 0.2205, slowing the
                        ' animation to 0.1 of BlendTarget.
                        If Not EntityCheck.HasReached(CType(_ped, GTA.Entity), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 0.220535432994366, EntityCheck.HasReachedHandler) Then
                            Level = 8
                            Dim rate As Double = 1.0
                            EntityAnimator.SetSpeed(CType(_ped, GTA.Entity), HashLookup.GetString(13128, HashLookup.Table), HashLookup.GetString(97484, HashLookup.Table), 0.1 * CType(Context, PedContext).BlendTarget * rate, EntityAnimator.SetSpeedHandler)
                            _lastTickTime = Clock.GetNow(Clock.NowHandler)
                        End If
                    ElseIf Level = 8 Then
                        Dim timeout As Short = 400
                        ' While the context is grounded and not IsActive2, the ped keeps 95% of
                        ' its velocity on each tick. For example, a speed of 10 becomes 9.5 on one
                        ' tick and 9.025 on the next.
                        If Not CType(Context, PedContext).IsActive2 AndAlso CType(Context, PedContext).IsGrounded Then
                            EntityActions.SetVector(_ped, FloatMath.Scale(EntityPosition.Read(CType(_ped, GTA.Ped), EntityPosition.VelocityHandler), 0.95F, FloatMath.ScaleHandler), EntityActions.SetVelocityHandler)
                        End If
                        ' After 400 ms at Level 8, the sequence ends through Holder30 with False.
                        ' Every other exit in this method passes True.
                        If TimeSpanMath.TotalMilliseconds(TimeMath.Subtract(Clock.GetNow(Clock.NowHandler), _lastTickTime, TimeMath.SubtractHandler), TimeSpanMath.TotalMillisecondsHandler) > timeout Then
                            Holder30.Invoke(Me, False, Holder30.Holder30Slot06)
                        End If
                    End If
                End Sub

            End Class

        End Class
    End Class
End Namespace
