' Drives a staged heavy-punch sequence against a target ped, and holds a small combat state that
' follows the same level-based lifecycle. HeavyPunchState.UpdateTarget moves an integer Level
' forward from 1 to 6. Each stage waits on an animation check or on a timer measured from
' StartTime, and StartTime is reset at most transitions. Halt sets Level back to 0 and stops the
' punch animation. In both classes Level 0 means idle and any positive Level means a sequence is
' under way, so CombatState only arms itself from Level 0.
Imports GTA.Math

Namespace App

    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Friend Class HeavyPunchState
                Inherits StateBase

                ''' <summary>
                ''' Shared across all instances and typed as Object; IsCacheEmpty and GetCachedState
                ''' read it, and GetCachedState casts it back to HeavyPunchState.
                ''' </summary>
                Friend Shared ActiveInstance As Object

                ''' <summary>
                ''' Runs one step of the punch. It refreshes Target from the context, applies the
                ''' checks that apply to every stage, then lets the branch for the current Level
                ''' either wait or move to the next Level. Holder30 slot 12 ends the sequence: it
                ''' gets True on each abort path and False only on the normal finish in stage 6.
                ''' </summary>
                Public Overrides Sub UpdateTarget()
                    Dim current As DateTime
                    Dim elapsed As TimeSpan

                    Holder12.Invoke(Me, Holder12.Holder12Slot18)
                    Target = CType(Context, PedContext).Target

                    ' Aborts at any Level, even before a sequence starts, when either target check
                    ' fails.
                    If PedQuery.Check(Target, PedQuery.CheckProc) OrElse Not ActionCheck.Check(Target, ActionCheck.CheckProc) Then
                        Holder30.Invoke(Me, True, Holder30.Holder30Slot12)
                        Return
                    End If

                    ' Level 0 means idle, so nothing below runs until Level has been set positive.
                    If Not Level > 0 Then
                        Return
                    End If

                    ' Applies to stages 2 to 6. StartTime is reset on entering stages 2, 3, 5 and
                    ' 6, so the 2000 ms limit counts from the most recent reset rather than from
                    ' the start of the punch. A stage that stays more than 2000 ms past that reset
                    ' aborts the punch.
                    If Level > 1 Then
                        current = ClockHelper.GetNow(ClockHelper.GetNowProc)
                        elapsed = TimeMath.Subtract(current, StartTime, TimeMath.SubtractProc)
                        If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsProc) > 2000.0 Then
                            Holder30.Invoke(Me, True, Holder30.Holder30Slot12)
                            Return
                        End If

                        If Not IsFleeing Then
                            ' When not fleeing, the effect gets the unit vector from the target's
                            ' position toward the point Holder24 returns with False; when fleeing
                            ' and not interrupted, the same direction is lerped with 0.0 and
                            ' passed to AttachUtil instead.
                            PedEffects.Apply(Context, VectorMath.Normalize(VectorOps.Subtract(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.GetPosition(Target, PositionReader.GetPositionProc), VectorOps.SubtractProc), VectorMath.NormalizeProc), False, 10.0, PedEffects.ApplyProc)
                        ElseIf Not IsInterrupted Then
                            Dim direction As Vector3 = NativeLerp.Apply(VectorMath.Normalize(VectorOps.Subtract(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.GetPosition(Target, PositionReader.GetPositionProc), VectorOps.SubtractProc), VectorMath.NormalizeProc), 0.0, NativeLerp.ApplyProc)
                            AttachUtil.Apply(CType(Target, GTA.Entity), direction, 2, True, AttachUtil.ApplyProc)
                        End If

                        If Level < 5 Then
                            ' Pushes the target toward the point Holder24 returns with True, using
                            ' ten times the raw offset and no normalisation, so the push grows
                            ' with distance. Stages 5 and 6 skip it because the hit has already
                            ' landed.
                            EntityActions.ApplyForce(Target, FloatMath.Scale(VectorOps.Subtract(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.GetPosition(Target, PositionReader.GetPositionProc), VectorOps.SubtractProc), 10.0F, FloatMath.ScaleProc), EntityActions.ApplyForceProc)
                        End If

                        CType(Context, PedContext).IsBlended = True
                        CType(Context, PedContext).IsCalm = True
                    End If

                    ' Stage 1 stays put while the held entity exists and the visibility check
                    ' fails. In that case Holder19 is consulted, and a False result aborts. Once
                    ' the entity is visible within 2.0 or no longer exists, the state moves to
                    ' stage 2.
                    If Level = 1 Then
                        Dim ready As Boolean = Not NativeVisibility.Check(Context, CType(HeldEntity, GTA.Entity), 2.0, NativeVisibility.CheckProc) AndAlso EntityChecker.Exists(CType(HeldEntity, GTA.Entity), EntityChecker.ExistsProc)
                        If Not ready Then
                            Level = 2
                            ' Stores the bone offset to the target scaled by 1.15; for example an
                            ' offset of (1, 0, 0) becomes (1.15, 0, 0).
                            Offset = FloatMath.Scale(BoneOps.GetOffset(HeldEntity, PositionReader.GetPosition(Target, PositionReader.GetPositionProc), BoneOps.GetOffsetProc), 1.15F, FloatMath.ScaleProc)
                            Holder12.Invoke(Context, Holder12.Holder12Slot07)
                            StartTime = ClockHelper.GetNow(ClockHelper.GetNowProc)
                        ElseIf Not Holder19.Invoke(Context, Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), CType(HeldEntity, GTA.Entity), 80, 1.0, True, Holder19.Holder19Slot01) Then
                            Holder30.Invoke(Me, True, Holder30.Holder30Slot12)
                        End If

                    ElseIf Level = 2 Then
                        ' While the punch animation is playing, it is slowed to 0.1 × BlendTarget.
                        ' If it is not playing, the else branch starts it, so the first tick in
                        ' stage 2 normally only launches the animation.
                        If EntityCheck.IsPlayingAnim(CType(Target, GTA.Entity), TextTable.GetString(14876, TextTable.GetStringProc), TextTable.GetString(97564, TextTable.GetStringProc), 1.0, EntityCheck.IsPlayingAnimProc) Then
                            EntityAnimator.SetAnimSpeed(CType(Target, GTA.Entity), TextTable.GetString(14876, TextTable.GetStringProc), TextTable.GetString(97564, TextTable.GetStringProc), 0.1 * CType(Context, PedContext).BlendTarget, EntityAnimator.SetAnimSpeedProc)

                            Dim finished As Boolean
                            ' The wind-up ends at once when IsActive2 is off or Holder04 slot 14
                            ' returns True. Otherwise it ends 300 ms after StartTime.
                            If Not CType(Context, PedContext).IsActive2 OrElse Holder04.Invoke(Context, Holder04.Holder04Slot14) Then
                                finished = True
                            Else
                                current = ClockHelper.GetNow(ClockHelper.GetNowProc)
                                elapsed = TimeMath.Subtract(current, StartTime, TimeMath.SubtractProc)
                                finished = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsProc) > 300.0
                            End If

                            If finished Then
                                Level = 3
                                EntityAnimator.SetAnimSpeed(CType(Target, GTA.Entity), TextTable.GetString(14876, TextTable.GetStringProc), TextTable.GetString(97564, TextTable.GetStringProc), 0.3 * CType(Context, PedContext).BlendTarget, EntityAnimator.SetAnimSpeedProc)
                                StartTime = ClockHelper.GetNow(ClockHelper.GetNowProc)
                            End If
                        Else
                            ' Uses unk2_air by default and the raw flag value 48 when IsActive2 is
                            ' set.
                            Dim flags As Game.Animation.animFlags = Game.Animation.animFlags.unk2_air
                            If CType(Context, PedContext).IsActive2 Then
                                flags = CType(48, Game.Animation.animFlags)
                            End If

                            If Not IsFleeing Then
                                ' When fleeing, the animation starts at 0.212082517445087 instead
                                ' of 0.082082517445087, at twice the blend-in speed; the later
                                ' start equals the value stage 4 checks against.
                                PedAnimator.PlayAnim(CType(Target, GTA.Ped), TextTable.GetString(14876, TextTable.GetStringProc), TextTable.GetString(97564, TextTable.GetStringProc), 4.0 * CType(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.082082517445087, True, "", -8.0, -1, False, PedAnimator.PlayAnimProc)
                            Else
                                PedAnimator.PlayAnim(CType(Target, GTA.Ped), TextTable.GetString(14876, TextTable.GetStringProc), TextTable.GetString(97564, TextTable.GetStringProc), 8.0 * CType(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.212082517445087, True, "", -8.0, -1, False, PedAnimator.PlayAnimProc)
                            End If
                        End If

                    ElseIf Level = 3 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.Invoke(Context, Holder04.Holder04Slot14)
                        End If

                        current = ClockHelper.GetNow(ClockHelper.GetNowProc)
                        elapsed = TimeMath.Subtract(current, StartTime, TimeMath.SubtractProc)
                        ' The hold lasts 300 ms times the Holder26 result, so a result of 2 gives
                        ' 600 ms. Fleeing skips the wait and moves straight to the fast 1.8 ×
                        ' BlendTarget swing.
                        If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsProc) > 300.0 * Holder26.Invoke(Context, Holder26.Holder26Slot01) OrElse IsFleeing Then
                            Level = 4
                            EntityAnimator.SetAnimSpeed(CType(Target, GTA.Entity), TextTable.GetString(14876, TextTable.GetStringProc), TextTable.GetString(97564, TextTable.GetStringProc), 1.8 * CType(Context, PedContext).BlendTarget, EntityAnimator.SetAnimSpeedProc)
                        End If

                    ElseIf Level = 4 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.Invoke(Context, Holder04.Holder04Slot13)
                        End If

                        ' Stage 4 ends when the animation check with 0.212082517445087 fails, and
                        ' that is the moment the hit is applied.
                        If Not EntityCheck.IsPlayingAnim(CType(Target, GTA.Entity), TextTable.GetString(14876, TextTable.GetStringProc), TextTable.GetString(97564, TextTable.GetStringProc), 0.212082517445087, EntityCheck.IsPlayingAnimProc) Then
                            Level = 5
                            ' The push direction is the target's heading with Z forced to 0.1,
                            ' which adds a small upward component.
                            Dim direction As Vector3 = GeometryHelper.Convert(HeadingGetter.GetDirection(Target, HeadingGetter.GetDirectionProc), GeometryHelper.ConvertProc)
                            direction.Z = 0.1F
                            Dim forceScale As Double = 1.0
                            Dim bone As Integer = CType(CType(Context, PedContext).Config, PedSettings).TorsoIndex

                            If IsFleeing Then
                                forceScale = 3.0
                                ' When fleeing, the bone index is multiplied by 1.5, rounded by
                                ' MathUtil2.Round and truncated with Fix; for example a TorsoIndex
                                ' of 10 becomes 15. forceScale 3.0 raises the Holder31 strength
                                ' from 12.0 to 36.0.
                                bone = CInt(Fix(MathUtil2.Round(bone * 1.5, MathUtil2.RoundProc)))
                                IsLocked = False
                            End If

                            ' Because IsLocked was just cleared when fleeing, a fleeing hit never
                            ' plays the basic sound; it plays the hit effect and the strong sound.
                            If IsLocked Then
                                PlayHitSound(Context, PedContext.TPunchHitSound.basic)
                            ElseIf IsFleeing Then
                                FollowTasks.Start(Context, CType(HeldEntity, GTA.Entity), True, FollowTasks.StartProc)
                            Else
                                PlayHitSound(Context, PedContext.TPunchHitSound.medium)
                            End If

                            ' The hit is applied by HotkeyBinder with 200, the Holder31 impulse on
                            ' the held entity, and AreaPush around the target. AreaPush's second
                            ' argument is 0.06 × ThrowDistance, so a ThrowDistance of 50 gives
                            ' 3.0. LastHitTime and StartTime then record the same moment.
                            HotkeyBinder.Invoke(Me, 200, HotkeyBinder.InvokeProc)
                            Holder31.Invoke(Context, CType(HeldEntity, GTA.Entity), direction, 12.0 * forceScale, bone, 1.0, 0.0, 1.0, Holder31.Holder31Slot01)
                            AreaPush.Push(2, 0.06 * CType(CType(Context, PedContext).Config, PedSettings).ThrowDistance, PositionReader.GetPosition(Target, PositionReader.GetPositionProc), 20.0, AreaPush.PushProc)
                            LastHitTime = ClockHelper.GetNow(ClockHelper.GetNowProc)
                            StartTime = ClockHelper.GetNow(ClockHelper.GetNowProc)
                        End If

                    ElseIf Level = 5 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.Invoke(Context, Holder04.Holder04Slot13)
                        End If

                        ' Stage 5 ends when the check with 0.232082517445088 fails, and the
                        ' follow-through is then slowed to 0.15 × BlendTarget, halved again when
                        ' fleeing.
                        If Not EntityCheck.IsPlayingAnim(CType(Target, GTA.Entity), TextTable.GetString(14876, TextTable.GetStringProc), TextTable.GetString(97564, TextTable.GetStringProc), 0.232082517445088, EntityCheck.IsPlayingAnimProc) Then
                            Level = 6
                            Dim speedScale As Double = 1.0
                            If IsFleeing Then
                                speedScale = 0.5
                            End If
                            EntityAnimator.SetAnimSpeed(CType(Target, GTA.Entity), TextTable.GetString(14876, TextTable.GetStringProc), TextTable.GetString(97564, TextTable.GetStringProc), 0.15 * CType(Context, PedContext).BlendTarget * speedScale, EntityAnimator.SetAnimSpeedProc)
                            StartTime = ClockHelper.GetNow(ClockHelper.GetNowProc)
                        End If

                    ElseIf Level = 6 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.Invoke(Context, Holder04.Holder04Slot13)
                        End If

                        ' Final recovery pause before the normal finish: 250 ms, or 500 ms when
                        ' fleeing.
                        Dim delay As Integer = 250
                        If IsFleeing Then
                            delay = 500
                        End If

                        current = ClockHelper.GetNow(ClockHelper.GetNowProc)
                        elapsed = TimeMath.Subtract(current, StartTime, TimeMath.SubtractProc)
                        If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsProc) > delay Then
                            Holder30.Invoke(Me, False, Holder30.Holder30Slot12)
                        End If
                    End If
                End Sub

                ''' <summary>
                ''' Holder30 slot 2 always receives the flag. The reset steps run only when Level is
                ''' positive, so calling Halt on an idle state does not reset the context a second
                ''' time or stop the animation again. The reset sets Level to 0, resets the context
                ''' through Holder12 slot 7 and Holder27, and blends the punch animation out with
                ''' 1.5.
                ''' </summary>
                Public Overrides Sub Halt(value As Boolean)
                    Holder30.Invoke(Me, value, Holder30.Holder30Slot02)
                    If Not Level > 0 Then
                        Return
                    End If

                    Level = 0
                    Holder12.Invoke(Context, Holder12.Holder12Slot07)
                    Holder27.Invoke(Context, Holder27.Holder27Slot01)
                    SpeechHelper.StopAnim(CType(Target, GTA.Ped), TextTable.GetString(14876, TextTable.GetStringProc), TextTable.GetString(97564, TextTable.GetStringProc), 1.5, SpeechHelper.StopAnimProc)
                End Sub

                Friend Shared Function IsCacheEmpty() As Boolean
                    Return ActiveInstance Is Nothing
                End Function

                ''' <summary>
                ''' Returns Nothing when ActiveInstance is Nothing; an object of another type makes
                ''' CType throw InvalidCastException.
                ''' </summary>
                Friend Shared Function GetCachedState() As HeavyPunchState
                    Return CType(ActiveInstance, HeavyPunchState)
                End Function

                ''' <summary>
                ''' Forwards to the instance PlayHitSound, so the object passed in must be a
                ''' PedContext or the cast throws.
                ''' </summary>
                Friend Shared Sub PlayHitSound(o As Object, s As PedContext.TPunchHitSound)
                    CType(o, PedContext).PlayHitSound(s)
                End Sub

            End Class

            Partial Friend Class CombatState
                Inherits StateBase

                Private _hitTime As DateTime
                Private _knockdownVictim As Object
                Private _cooldownStart As DateTime
                Friend Shared _activeState As Object

                Public Sub New(context As PedContext, Optional slot As Integer = -1)
                    MyBase.New(context, slot)
                End Sub

                ''' <summary>
                ''' Arms the state only from Level 0 and only for an existing entity, so a call made
                ''' while a sequence is running is ignored. Arming clears the fleeing and
                ''' interrupted flags and Offset and stamps _hitTime.
                ''' </summary>
                Public Overrides Sub Restart(entity As GTA.Entity, Optional offset As GTA.Math.Vector3 = Nothing)
                    If Level = 0 AndAlso EntityChecker.Exists(entity, EntityChecker.ExistsProc) Then
                        Level = 1
                        HeldEntity = entity
                        IsFleeing = False
                        IsInterrupted = False
                        Me.Offset = Nothing
                        _hitTime = ClockHelper.GetNow(ClockHelper.GetNowProc)
                    End If
                End Sub

                Public Function IsActive() As Boolean
                    Return Level > 0
                End Function

                ''' <summary>
                ''' Reports overdue only at Level 5 or above, once more milliseconds than Priority
                ''' have passed since _cooldownStart; for example, with a Priority of 1000 it turns
                ''' True 1001 ms after _cooldownStart. Any lower Level returns False.
                ''' </summary>
                Public Overrides Function IsOverdue() As Boolean
                    Dim expired As Boolean = False
                    If Level > 4 Then
                        Dim current As DateTime = ClockHelper.GetNow(ClockHelper.GetNowProc)
                        Dim elapsed As TimeSpan = TimeMath.Subtract(current, _cooldownStart, TimeMath.SubtractProc)
                        expired = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsProc) > Priority
                    End If
                    Return expired
                End Function

                ''' <summary>
                ''' Stricter than IsActive: Level 1 counts as active but not as running.
                ''' </summary>
                Public Overrides Function IsRunning() As Boolean
                    Return Level > 1
                End Function

            End Class

        End Class

    End Class

End Namespace
