' Runs a ped's climb-and-strike sequence as a numbered state machine on the inherited Level field,
' plus a halt override for the combat state that resets its level. Restart moves an idle ClimbTask
' to Level 1, and each UpdateTarget call then advances at most one stage, from 1 through 6. Stage
' changes reset _startTime, which drives the per-stage timeouts. _lastTime is stamped when the hit
' lands at Level 5 and is read only by IsOverdue. Every exit goes through Holder30.lta with slot
' 07, passing True on abort paths and False on the normal finish.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Friend Class CombatBehavior
                Inherits StateBase

                ''' <summary>
                ''' Holder30.lta always runs first, but the level reset, the context call and the
                ''' 1.5-blend animation run only when the state was active, so halting an idle state
                ''' twice has no further effect.
                ''' </summary>
                Public Overrides Sub Halt(value As Boolean)
                    Holder30.lta(Me, value, Holder30.Holder30Slot02)
                    If Level > 0 Then
                        Level = 0
                        Holder12.lqh(Context, Holder12.Holder12Slot07)
                        AnimationPlayer.izt(CType(_ped, GTA.Ped), HashLookup.iaj(13128, HashLookup.iag), HashLookup.iaj(97484, HashLookup.iag), 1.5, AnimationPlayer.izs)
                    End If
                End Sub
            End Class

            Partial Friend Class ClimbTask
                Inherits StateBase

                Private _startTime As Date
                Private _lastTime As Date

                ''' <summary>
                ''' Passes the owner and optional index straight to StateBase; the default index of
                ''' -1 is whatever StateBase accepts as unset.
                ''' </summary>
                Public Sub New(owner As PedContext, Optional index As Integer = -1)
                    MyBase.New(owner, index)
                    Diagnostics2.iad(Diagnostics2.hzj)
                    Diagnostics2.iad(Diagnostics2.hzk)
                End Sub

                ''' <summary>
                ''' Starts only from Level 0, so a restart while the sequence is running is ignored
                ''' and cannot overwrite HeldEntity or reset the timer mid-climb. Offset and both
                ''' flags are cleared here because later stages read them.
                ''' </summary>
                Public Overrides Sub Restart(entity As GTA.Entity, Optional position As GTA.Math.Vector3 = Nothing)
                    If Level = 0 Then
                        Level = 1
                        HeldEntity = entity
                        IsFleeing = False
                        IsInterrupted = False
                        Offset = New GTA.Math.Vector3()
                        _startTime = Clock.iat(Clock.ias)
                    End If
                End Sub

                Public Function IsActive() As Boolean
                    Return Level > 0
                End Function

                ''' <summary>
                ''' Only counts once Level is above 4, which is reached only after the hit stamps
                ''' _lastTime, so a stale _lastTime from an earlier run is never compared. The
                ''' elapsed value since the hit is compared against Priority.
                ''' </summary>
                Public Overrides Function IsOverdue() As Boolean
                    Dim result As Boolean
                    If Level > 4 Then
                        Dim currentTime As Date = Clock.iat(Clock.ias)
                        Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _lastTime, TimeMath.iau)
                        result = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > Priority
                    Else
                        result = False
                    End If
                    Return result
                End Function

                Public Overrides Function IsRunning() As Boolean
                    Return Level > 1
                End Function

                ''' <summary>
                ''' Called once per tick. It refreshes _target from the context first, so each later
                ''' check uses the current target, then runs at most one stage block per call.
                ''' </summary>
                Public Overrides Sub UpdateTarget()
                    Holder12.lqh(Me, Holder12.Holder12Slot18)
                    _target = CType(Context, PedContext).Target

                    ' These target checks run before the Level test, so even an idle task issues
                    ' the abort call when the target fails them.
                    Dim shouldStop As Boolean = PedQuery.jpn(_target, PedQuery.jou) OrElse Not ActionCheck.jev(_target, ActionCheck.jee)
                    If shouldStop Then
                        Holder30.lta(Me, True, Holder30.Holder30Slot07)
                        Return
                    End If

                    If Level <= 0 Then
                        Return
                    End If

                    ' Shared per-tick work for Levels 2 to 6. It is skipped at Level 1, which has
                    ' not yet started the climb.
                    If Level > 1 Then
                        Dim currentTime As Date = Clock.iat(Clock.ias)
                        Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _startTime, TimeMath.iau)
                        ' _startTime is reset on most stage changes, so this 2000 limit applies
                        ' per stage rather than to the whole sequence. Level 3 does not reset it,
                        ' so Levels 3 and 4 share the clock started when Level 2 ended.
                        If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 2000.0 Then
                            Holder30.lta(Me, True, Holder30.Holder30Slot07)
                            Return
                        End If

                        ' When not fleeing, the context is given a direction derived from the
                        ' Holder24 point and the target position. When fleeing and not
                        ' interrupted, a vector from the same difference is passed through
                        ' NativeLerp and applied to the target through AttachUtil instead.
                        If Not IsFleeing Then
                            PedEffects.kqx(Context, VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), EntityPosition.iib(_target, EntityPosition.iht), VectorOps.isk), VectorMath.iyo), False, 10.0, PedEffects.kqw)
                        ElseIf Not IsInterrupted Then
                            Dim attachOffset As GTA.Math.Vector3 = NativeLerp.jxm(VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), EntityPosition.iib(_target, EntityPosition.iht), VectorOps.isk), VectorMath.iyo), 0.0, NativeLerp.jxl)
                            AttachUtil.kjw(CType(_target, GTA.Entity), attachOffset, 2, True, AttachUtil.kjv)
                        End If

                        ' Stops once the hit has landed at Level 5. The point passed to
                        ' EntityActions is built from the Holder24 point, its direction to the
                        ' target scaled by 0.35, and a final 10.0 scale.
                        If Level < 5 Then
                            EntityActions.izr(_target, FloatMath.isf(VectorOps.isl(VectorOps.isl(Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), FloatMath.isf(VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), EntityPosition.iib(_target, EntityPosition.iht), VectorOps.isk), VectorMath.iyo), 0.35F, FloatMath.ise), VectorOps.isk), EntityPosition.iib(_target, EntityPosition.iht), VectorOps.isk), 10.0F, FloatMath.ise), EntityActions.izf)
                        End If

                        CType(Context, PedContext).IsBlended = True
                        CType(Context, PedContext).IsCalm = True
                    End If

                    ' The task stays at Level 1 while HeldEntity passes the EntityChecks test and
                    ' the 4.0 visibility call returns False. Each tick it retries Holder19.lqv and
                    ' aborts only if that call returns False. Once either condition fails, it
                    ' falls through and advances.
                    If Level = 1 Then
                        Dim canReach As Boolean = EntityChecks.iio(CType(HeldEntity, GTA.Entity), EntityChecks.iie) AndAlso Not NativeVisibility.krj(Context, CType(HeldEntity, GTA.Entity), 4.0, NativeVisibility.kri)
                        If canReach Then
                            If Not Holder19.lqv(Context, Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), CType(HeldEntity, GTA.Entity), 80, 1.0, True, Holder19.Holder19Slot01) Then
                                Holder30.lta(Me, True, Holder30.Holder30Slot07)
                            End If
                            Return
                        End If

                        Level = 2
                        ' Offset is set only when HeldEntity passes the check, and otherwise keeps
                        ' the zero vector set by Restart.
                        If EntityChecks.iio(CType(HeldEntity, GTA.Entity), EntityChecks.iie) Then
                            Offset = FloatMath.isf(BoneOps.isi(HeldEntity, EntityPosition.iib(_target, EntityPosition.iht), BoneOps.ish), 1.15F, FloatMath.ise)
                        End If
                        Holder12.lqh(Context, Holder12.Holder12Slot07)
                        wt.khg(CType(_target, GTA.Ped), 20.0, wt.khe)
                        _startTime = Clock.iat(Clock.ias)
                        Return
                    End If

                    ' While the clip is not detected, it is (re)started and the stage waits.
                    ' Fleeing changes only the 0.25 argument to 0.26, and IsActive2 swaps the
                    ' flags for the raw value 48.
                    If Level = 2 Then
                        Dim notPlaying As Boolean = Not EntityCheck.iyd(CType(_target, GTA.Entity), HashLookup.iaj(14464, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 1.0, EntityCheck.iyb)
                        If notPlaying Then
                            Dim flags As Game.Animation.animFlags = Game.Animation.animFlags.unk2_air
                            If CType(Context, PedContext).IsActive2 Then
                                flags = CType(48, Game.Animation.animFlags)
                            End If
                            If Not IsFleeing Then
                                PedAnimator.iyf(CType(_target, GTA.Ped), HashLookup.iaj(14464, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 8.0, flags, False, 1.0, 0.25, True, "", -8.0, -1, False, PedAnimator.iye)
                            Else
                                PedAnimator.iyf(CType(_target, GTA.Ped), HashLookup.iaj(14464, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 8.0, flags, False, 1.0, 0.26, True, "", -8.0, -1, False, PedAnimator.iye)
                            End If
                            Return
                        End If

                        EntityAnimator.iyn(CType(_target, GTA.Entity), HashLookup.iaj(14464, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.1, EntityAnimator.iyk)

                        Dim advance As Boolean
                        ' Advances at once when IsActive2 is off or Holder04.llq returns True.
                        ' Otherwise it waits until more than 300 has elapsed since the Level 1 to
                        ' 2 change.
                        If Not CType(Context, PedContext).IsActive2 OrElse Holder04.llq(Context, Holder04.Holder04Slot14) Then
                            advance = True
                        Else
                            Dim currentTime As Date = Clock.iat(Clock.ias)
                            Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _startTime, TimeMath.iau)
                            advance = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 300.0
                        End If

                        If advance Then
                            Level = 3
                            EntityAnimator.iyn(CType(_target, GTA.Entity), HashLookup.iaj(14464, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.1, EntityAnimator.iyk)
                            _startTime = Clock.iat(Clock.ias)
                        End If
                        Return
                    End If

                    ' A one-tick stage with no wait. It calls the animator with 1.5 instead of
                    ' 0.1, and it leaves _startTime as it was.
                    If Level = 3 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.llq(Context, Holder04.Holder04Slot14)
                        End If
                        Level = 4
                        EntityAnimator.iyn(CType(_target, GTA.Entity), HashLookup.iaj(14464, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 1.5, EntityAnimator.iyk)
                        Return
                    End If

                    If Level = 4 Then
                        ' Waits until the clip check with the 0.3478 argument fails, then lands
                        ' the hit once and moves on, so the push and sound cannot repeat.
                        Dim notPlaying As Boolean = Not EntityCheck.iyd(CType(_target, GTA.Entity), HashLookup.iaj(14464, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.347841484546661, EntityCheck.iyb)
                        If notPlaying Then
                            Level = 5
                            Dim pushDirection As GTA.Math.Vector3 = GeometryHelper.jih(HeadingGetter.jgx(_target, HeadingGetter.jgt), GeometryHelper.jif)
                            pushDirection.Z = -0.75F
                            Dim forceScale As Double = 1.0
                            ' The mask index is taken from the PedSettings config. When fleeing it
                            ' is multiplied by 1.5, passed through MathUtil2.igt and truncated
                            ' with Fix. The force scale also becomes 3, so the push strength goes
                            ' from 35 to 105.
                            Dim maskIndex As Integer = CType(CType(Context, PedContext).Config, PedSettings).MaskIndex
                            If IsFleeing Then
                                forceScale = 3.0
                                maskIndex = CInt(Fix(MathUtil2.igt(maskIndex * 1.5, MathUtil2.ign)))
                                IsLocked = False
                            End If
                            HotkeyBinder.ifi(Me, 200, HotkeyBinder.iff)
                            Holder31.ltc(Context, CType(HeldEntity, GTA.Entity), pushDirection, 35.0 * forceScale, maskIndex, 2.0, 0.0, 1.0, Holder31.Holder31Slot01)
                            ApplyPunch(Context, PedContext.TPunchHitSound.medium)
                            ' The strength passed to AreaPush is 0.11 times the configured
                            ' JumpHeight, for example 0.11 × 10 = 1.1.
                            AreaPush.lap(2, 0.11 * CType(CType(Context, PedContext).Config, PedSettings).JumpHeight, EntityPosition.iib(_target, EntityPosition.iht), 20.0, AreaPush.lao)
                            ' Both clocks are stamped here: _lastTime feeds IsOverdue, and
                            ' _startTime restarts the 2000 stage limit for Level 5.
                            _lastTime = Clock.iat(Clock.ias)
                            _startTime = Clock.iat(Clock.ias)
                        End If
                        Return
                    End If

                    If Level = 5 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.llq(Context, Holder04.Holder04Slot14)
                        End If
                        ' Same clip check as Level 4 but with 0.397. When it fails, Level 6 starts
                        ' and the timer resets for the closing wait.
                        Dim notPlaying As Boolean = Not EntityCheck.iyd(CType(_target, GTA.Entity), HashLookup.iaj(14464, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.397, EntityCheck.iyb)
                        If notPlaying Then
                            Level = 6
                            EntityAnimator.iyn(CType(_target, GTA.Entity), HashLookup.iaj(14464, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.01, EntityAnimator.iyk)
                            _startTime = Clock.iat(Clock.ias)
                        End If
                        Return
                    End If

                    If Level = 6 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.llq(Context, Holder04.Holder04Slot14)
                        End If
                        Dim currentTime As Date = Clock.iat(Clock.ias)
                        Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _startTime, TimeMath.iau)
                        ' After more than 500 since entering Level 6, the task ends through
                        ' Holder30.lta with False. This is the only exit that passes False, which
                        ' separates a normal finish from the abort paths above.
                        If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 500.0 Then
                            Holder30.lta(Me, False, Holder30.Holder30Slot07)
                        End If
                    End If
                End Sub
            End Class

        End Class
    End Class
End Namespace
