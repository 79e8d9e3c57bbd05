' Runs a frame-by-frame, multi-stage sequence for one ped, driven by the integer Level, which
' advances from 1 through 14. Each call to UpdateTarget refreshes _ped from the context. For every
' Level above 1 it first runs the shared steering and timeout logic, then the block for the
' current Level. Stages advance on three kinds of triggers: animation checks with phase
' thresholds, elapsed time since _lastCheckTime, and visibility tests on HeldEntity. Every stage
' change resets _lastCheckTime, so each timer and the shared timeout count from the moment the
' current stage began.
Imports System.Runtime.CompilerServices

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Friend Class ActiveState
                Inherits StateBase

                ''' <summary>
                ''' Called once per update while this state is active. Level 0 or below does nothing
                ''' past the initial checks. Each branch returns early only in the Level &gt; 1
                ''' timeout. Otherwise control falls through to exactly one Level block per call, so
                ''' a stage change takes effect on the next call. Holder30 is called with True on
                ''' every failure path and at the Level 14 flag check. It is called with False when
                ''' Level 13 or Level 14 finishes normally.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Overrides Sub UpdateTarget()
                    ' Both locals are reused by several stages. Each stage recomputes them right
                    ' before comparing against its own threshold.
                    Dim checkTime As DateTime
                    Dim elapsed As TimeSpan

                    ' Runs before _ped is refreshed, on every call, whatever the Level.
                    Holder12.Invoke(Me, Holder12.Holder12Slot18)
                    ' Re-read from the context on every call, so a change of Target is picked up
                    ' without resetting Level.
                    _ped = CType(Context, PedContext).Target

                    ' OrElse short-circuits, so ActionCheck is only evaluated when PedQuery
                    ' reports False. Either condition ends the sequence regardless of Level.
                    If PedQuery.Invoke(_ped, PedQuery.Slot1) OrElse Not ActionCheck.Invoke(_ped, ActionCheck.Slot1) Then
                        Holder30.Invoke(Me, True, Holder30.Holder30Slot08)
                    ElseIf Level > 0 Then
                        ' Shared per-frame work for every stage from 2 up. It runs before the
                        ' Level-specific block below.
                        If Level > 1 Then
                            checkTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            ' _lastCheckTime is reset on every stage change, so this measures time
                            ' spent in the current stage only.
                            elapsed = TimeMath.Invoke(checkTime, _lastCheckTime, TimeMath.Slot1)
                            ' A global per-stage timeout of 2000. Every stage's own wait must stay
                            ' below it, or the stage is cut off. Level 14 waits up to 1300 and
                            ' Level 6 up to 800. Level 3 waits 250 times the Holder26 result, so a
                            ' result of 8 or more (8 × 250 = 2000) lets this timeout fire first.
                            If TimeSpanMath.Invoke(elapsed, TimeSpanMath.Slot1) > 2000.0 Then
                                Holder30.Invoke(Me, True, Holder30.Holder30Slot08)
                                Return
                            End If

                            ' Levels 2 to 4 keep steering toward the point from Holder24. Levels 5
                            ' to 7 skip both branches. Levels 8 and up reapply the stored
                            ' _lastPosition.
                            If Level < 5 Then
                                If Not IsFleeing Then
                                    ' When not fleeing, the direction from _ped to the Holder24
                                    ' point is passed to PedEffects with 10.0.
                                    PedEffects.Invoke(Context, VectorMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_ped, PositionReader.Slot1), VectorOps.Slot2), VectorMath.Slot1), False, 10.0, PedEffects.Slot1)
                                ElseIf Not IsInterrupted Then
                                    ' When fleeing and not interrupted, the same direction is
                                    ' converted by NativeLerp. It is then turned 45 on Z before
                                    ' being applied through AttachUtil with mode 2.
                                    Dim rotation As GTA.Math.Vector3 = NativeLerp.Invoke(VectorMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_ped, PositionReader.Slot1), VectorOps.Slot2), VectorMath.Slot1), 0.0, NativeLerp.Slot1)
                                    rotation.Z -= 45.0F
                                    AttachUtil.Invoke(CType(_ped, GTA.Entity), rotation, 2, True, AttachUtil.Slot1)
                                End If
                                ' Captured every frame during Levels 2 to 4. It is later passed to
                                ' AttachUtil in the same argument slot as the rotation above, and
                                ' its X is eased in Levels 8 to 13.
                                _lastPosition = PositionReader.Invoke(_ped, PositionReader.Slot3)
                                ' Drives _ped toward the Holder24 point (called with True here),
                                ' scaling the offset by 10.
                                EntityActions.Invoke(_ped, FloatMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_ped, PositionReader.Slot1), VectorOps.Slot2), 10.0F, FloatMath.Slot1), EntityActions.Slot1)
                            ElseIf Level > 7 Then
                                ' Levels 8 to 14 re-send the stored value each frame. Because
                                ' Levels 8 to 13 edit its X first, the applied value changes
                                ' gradually.
                                AttachUtil.Invoke(CType(_ped, GTA.Entity), _lastPosition, 2, True, AttachUtil.Slot1)
                            End If

                            ' All three context flags are forced True on every frame for Level 2
                            ' and up. No branch in this method clears them.
                            CType(Context, PedContext).IsBlended = True
                            CType(Context, PedContext).IsCalm = True
                            CType(Context, PedContext).IsDowned = True
                        End If

                        If Level = 1 Then
                            ' If NativeVisibility is False and EntityChecker is True, the ped
                            ' keeps approaching through Holder19 and stays at Level 1. Any other
                            ' combination moves straight to Level 2.
                            If Not NativeVisibility.Invoke(Context, CType(HeldEntity, GTA.Entity), 2.0, NativeVisibility.Slot1) AndAlso EntityChecker.Invoke(CType(HeldEntity, GTA.Entity), EntityChecker.Slot1) Then
                                ' A False result from Holder19 ends the sequence through Holder30.
                                ' A True result simply waits for the next frame.
                                If Not Holder19.Invoke(Context, Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), CType(HeldEntity, GTA.Entity), 80, 1.0, True, Holder19.Holder19Slot01) Then
                                    Holder30.Invoke(Me, True, Holder30.Holder30Slot08)
                                End If
                            Else
                                Level = 2
                                ' Offset is the BoneOps result for HeldEntity relative to _ped's
                                ' position, scaled by 1.15. Level 8 recomputes it the same way.
                                Offset = FloatMath.Invoke(BoneOps.Invoke(HeldEntity, PositionReader.Invoke(_ped, PositionReader.Slot1), BoneOps.Slot1), 1.15F, FloatMath.Slot1)
                                Holder12.Invoke(Context, Holder12.Holder12Slot07)
                                ' Passes HeldEntity's PositionReader.Slot2 value to _ped through
                                ' EntityActions. Level 8 repeats this call on entering Level 9.
                                EntityActions.Invoke(_ped, PositionReader.Invoke(HeldEntity, PositionReader.Slot2), EntityActions.Slot1)
                                ' Starts the timer for Level 2 and for the shared 2000 timeout.
                                _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            End If

                        ElseIf Level = 2 Then
                            ' EntityCheck with 1.0 acts as the "already playing" test in every
                            ' stage. While it is False, the animation is (re)started each frame.
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14876, TextTable.Slot1), TextTable.Invoke(96638, TextTable.Slot1), 1.0, EntityCheck.Slot1) Then
                                ' Flag value 48 replaces unk2_air whenever IsActive2 is set. Level
                                ' 9 and Level 14 use the same override.
                                Dim flags As Game.Animation.animFlags = Game.Animation.animFlags.unk2_air
                                If CType(Context, PedContext).IsActive2 Then
                                    flags = CType(48, Game.Animation.animFlags)
                                End If
                                If Not IsFleeing Then
                                    ' Default start phase. It drops to 0.025 only when IsActive2
                                    ' and IsGrounded are both set, and the fleeing branch always
                                    ' uses the default. Fleeing doubles the blend factor, 8
                                    ' against 4, each multiplied by BlendSpeed.
                                    Dim startPhase As Double = 0.128944628089666
                                    If CType(Context, PedContext).IsActive2 AndAlso CType(Context, PedContext).IsGrounded Then
                                        startPhase = 0.025
                                    End If
                                    PedAnimator.Invoke(CType(_ped, GTA.Ped), TextTable.Invoke(14876, TextTable.Slot1), TextTable.Invoke(96638, TextTable.Slot1), 4.0 * CType(Context, PedContext).BlendSpeed, flags, False, 1.0, startPhase, True, "", -8.0, -1, False, PedAnimator.Slot1)
                                Else
                                    PedAnimator.Invoke(CType(_ped, GTA.Ped), TextTable.Invoke(14876, TextTable.Slot1), TextTable.Invoke(96638, TextTable.Slot1), 8.0 * CType(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.128944628089666, True, "", -8.0, -1, False, PedAnimator.Slot1)
                                End If
                            Else
                                ' Once playing, this animation is slowed to 0.1 of BlendTarget
                                ' until Level 3 speeds it up.
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14876, TextTable.Slot1), TextTable.Invoke(96638, TextTable.Slot1), 0.1 * CType(Context, PedContext).BlendTarget, EntityAnimator.Slot1)
                                Dim advance As Boolean
                                ' OrElse keeps Holder04 Slot14 from being called when IsActive2 is
                                ' False. In that case the stage advances at once, on the first
                                ' frame the animation is found playing.
                                If Not CType(Context, PedContext).IsActive2 OrElse Holder04.Invoke(Context, Holder04.Holder04Slot14) Then
                                    advance = True
                                Else
                                    checkTime = ClockHelper.Invoke(ClockHelper.Slot1)
                                    elapsed = TimeMath.Invoke(checkTime, _lastCheckTime, TimeMath.Slot1)
                                    ' With IsActive2 set and Holder04 returning False, the stage
                                    ' still advances after more than 300 elapsed.
                                    advance = TimeSpanMath.Invoke(elapsed, TimeSpanMath.Slot1) > 300.0
                                End If
                                If advance Then
                                    Level = 3
                                    EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14876, TextTable.Slot1), TextTable.Invoke(96638, TextTable.Slot1), 0.1 * CType(Context, PedContext).BlendTarget, EntityAnimator.Slot1)
                                    _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                                End If
                            End If

                        ElseIf Level = 3 Then
                            If CType(Context, PedContext).IsActive2 Then
                                ' The result is ignored here. The call is made each frame only for
                                ' its effect when IsActive2 is set.
                                Holder04.Invoke(Context, Holder04.Holder04Slot14)
                            End If
                            checkTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            elapsed = TimeMath.Invoke(checkTime, _lastCheckTime, TimeMath.Slot1)
                            ' Fleeing skips the wait. Otherwise the wait scales with Holder26: a
                            ' result of 2 means waiting past 500.
                            If TimeSpanMath.Invoke(elapsed, TimeSpanMath.Slot1) > 250.0 * Holder26.Invoke(Context, Holder26.Holder26Slot01) OrElse IsFleeing Then
                                Level = 4
                                ' Speeds the same animation to 1.5 of BlendTarget. Level 4 then
                                ' waits on the 0.24 check.
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14876, TextTable.Slot1), TextTable.Invoke(96638, TextTable.Slot1), 1.5 * CType(Context, PedContext).BlendTarget, EntityAnimator.Slot1)
                            End If

                        ElseIf Level = 4 Then
                            If CType(Context, PedContext).IsActive2 Then
                                Holder04.Invoke(Context, Holder04.Holder04Slot13)
                            End If
                            ' Unlike the 1.0 checks, the threshold 0.24 here gates the launch.
                            ' Level 5 and Level 6 use 0.2319… and 0.2859… in the same way.
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14876, TextTable.Slot1), TextTable.Invoke(96638, TextTable.Slot1), 0.24, EntityCheck.Slot1) Then
                                Level = 5
                                Dim direction As GTA.Math.Vector3 = GeometryHelper.Invoke(HeadingGetter.Invoke(_ped, HeadingGetter.Slot1), GeometryHelper.Slot1)
                                ' The heading vector gets an upward Z of 1. Level 11 uses −1 for a
                                ' downward hit instead.
                                direction.Z = 1.0F
                                Dim force As Double = 1.0
                                ' The count is half of HandsIndex passed through MathUtil2.
                                ' Fleeing passes 1.5 times that result through MathUtil2 again: if
                                ' the first result is 4, fleeing passes 6.
                                Dim count As Integer = CInt(MathUtil2.Invoke(CType(CType(Context, PedContext).Config, PedSettings).HandsIndex * 0.5, MathUtil2.Slot1))
                                If IsFleeing Then
                                    force = 3.0
                                    count = CInt(MathUtil2.Invoke(count * 1.5, MathUtil2.Slot1))
                                End If
                                ' The multipliers stack, so force is 1, 3, or 9. With the 12
                                ' factor, Holder31 receives 12, 36, or 108.
                                If CType(Context, PedContext).IsGrounded Then
                                    force *= 3.0
                                End If
                                ' IsLocked is cleared before the hit and the launch, in both
                                ' launch phases. The hit is medium here and strong (True) at
                                ' Level 11.
                                IsLocked = False
                                FollowTasks.Invoke(Context, CType(HeldEntity, GTA.Entity), False, FollowTasks.Slot1)
                                ' Only this launch calls HotkeyBinder, with 200. The Level 11
                                ' launch does not.
                                HotkeyBinder.Invoke(Me, 200, HotkeyBinder.Slot1)
                                ' Direction and force go to Holder31 together with count. The 5.0
                                ' in this call is 0.0 in the Level 11 launch.
                                Holder31.Invoke(Context, CType(HeldEntity, GTA.Entity), direction, 12.0 * force, count, 1.0, 5.0, 1.0, Holder31.Holder31Slot01)
                                ' AreaPush strength is 0.1 × JumpHeight over radius 20 around
                                ' _ped. Level 11 uses 0.12.
                                AreaPush.Invoke(2, 0.1 * CType(CType(Context, PedContext).Config, PedSettings).JumpHeight, PositionReader.Invoke(_ped, PositionReader.Slot1), 20.0, AreaPush.Slot1)
                                _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            End If

                        ElseIf Level = 5 Then
                            If CType(Context, PedContext).IsActive2 Then
                                Holder04.Invoke(Context, Holder04.Holder04Slot13)
                            End If
                            ' Level 5 only waits for the next phase check and restarts the timer.
                            ' It applies no forces.
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14876, TextTable.Slot1), TextTable.Invoke(96638, TextTable.Slot1), 0.231944628089666, EntityCheck.Slot1) Then
                                Level = 6
                                _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            End If

                        ElseIf Level = 6 Then
                            If CType(Context, PedContext).IsActive2 Then
                                Holder04.Invoke(Context, Holder04.Holder04Slot13)
                            End If
                            ' Fleeing halves the slowed rate applied below, so 0.25 × BlendTarget
                            ' becomes 0.125 × BlendTarget.
                            Dim speedFactor As Double = 1.0
                            If IsFleeing Then
                                speedFactor = 0.5
                            End If
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14876, TextTable.Slot1), TextTable.Invoke(96638, TextTable.Slot1), 0.285944628089666, EntityCheck.Slot1) Then
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14876, TextTable.Slot1), TextTable.Invoke(96638, TextTable.Slot1), 0.25 * CType(Context, PedContext).BlendTarget * speedFactor, EntityAnimator.Slot1)
                            End If
                            ' The wait is 500, or 800 when fleeing. Both stay under the shared
                            ' 2000 timeout.
                            Dim waitMs As Short = 500
                            If IsFleeing Then
                                waitMs = 800
                            End If
                            checkTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            elapsed = TimeMath.Invoke(checkTime, _lastCheckTime, TimeMath.Slot1)
                            If TimeSpanMath.Invoke(elapsed, TimeSpanMath.Slot1) > waitMs Then
                                ' This is the same visibility test as in Level 1 and Level 8.
                                ' Level 7 plays an extra animation first, while Level 8 goes
                                ' straight to the approach or hand-off.
                                If Not NativeVisibility.Invoke(Context, CType(HeldEntity, GTA.Entity), 2.0, NativeVisibility.Slot1) AndAlso EntityChecker.Invoke(CType(HeldEntity, GTA.Entity), EntityChecker.Slot1) Then
                                    Level = 7
                                Else
                                    Level = 8
                                End If
                                ' Both calls run once, on leaving Level 6, whichever of Level 7 or
                                ' Level 8 is chosen.
                                PedTasks.Invoke(CType(_ped, GTA.Ped), 2.0, PedTasks.Slot1)
                                AudioUtil.Invoke(Context, CType(HeldEntity, GTA.Entity), 20, False, 1.0, AudioUtil.Slot1)
                                _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            End If

                        ElseIf Level = 7 Then
                            ' Level 7 advances as soon as this second animation is found playing.
                            ' It does not repeat the visibility test.
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97244, TextTable.Slot1), 1.0, EntityCheck.Slot1) Then
                                PedAnimator.Invoke(CType(_ped, GTA.Ped), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97244, TextTable.Slot1), 2.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.215203835964203, True, "", -8.0, -1, False, PedAnimator.Slot1)
                            Else
                                Level = 8
                                ' Slot2 is called with the same value used as the start phase
                                ' above, 0.2152…. Levels 11 to 14 use Slot2 the same way to hold a
                                ' fixed value.
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97244, TextTable.Slot1), 0.215203835964203, EntityAnimator.Slot2)
                                _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            End If

                        ElseIf Level = 8 Then
                            ' Eases X toward 15 by 10% of the remaining gap each frame. From 0 it
                            ' goes 1.5, then 2.85, then 4.065. The shared Level > 7 step reapplies
                            ' the value on the next frame.
                            _lastPosition.X = CSng(_lastPosition.X + (15.0F - _lastPosition.X) * 0.1)
                            If Not NativeVisibility.Invoke(Context, CType(HeldEntity, GTA.Entity), 2.0, NativeVisibility.Slot1) AndAlso EntityChecker.Invoke(CType(HeldEntity, GTA.Entity), EntityChecker.Slot1) Then
                                ' Mirrors Level 1. Here the target point is the Holder24 point
                                ' offset by a VectorFactory vector, with 40 in place of 80 and
                                ' False in place of True.
                                If Not Holder19.Invoke(Context, VectorOps.Invoke(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), VectorFactory.Invoke(VectorFactory.Slot1), VectorOps.Slot1), CType(HeldEntity, GTA.Entity), 40, 1.0, False, Holder19.Holder19Slot01) Then
                                    Holder30.Invoke(Me, True, Holder30.Holder30Slot08)
                                End If
                            Else
                                Level = 9
                                Offset = FloatMath.Invoke(BoneOps.Invoke(HeldEntity, PositionReader.Invoke(_ped, PositionReader.Slot1), BoneOps.Slot1), 1.15F, FloatMath.Slot1)
                                ' PedTasks gets 10.0 here, against 2.0 on leaving Level 6.
                                PedTasks.Invoke(CType(_ped, GTA.Ped), 10.0, PedTasks.Slot1)
                                Holder12.Invoke(Context, Holder12.Holder12Slot07)
                                EntityActions.Invoke(_ped, PositionReader.Invoke(HeldEntity, PositionReader.Slot2), EntityActions.Slot1)
                                _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            End If

                        ElseIf Level = 9 Then
                            ' Keeps easing X toward 15 while Level 9 plays its two animations.
                            _lastPosition.X = CSng(_lastPosition.X + (15.0F - _lastPosition.X) * 0.1)
                            ' The pull toward the Holder24 point uses factor 10, or 50 when
                            ' grounded. Levels 9 to 11 apply it each frame.
                            Dim pushForce As Short = 10
                            If CType(Context, PedContext).IsGrounded Then
                                pushForce = 50
                            End If
                            EntityActions.Invoke(_ped, FloatMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_ped, PositionReader.Slot1), VectorOps.Slot2), pushForce, FloatMath.Slot1), EntityActions.Slot1)
                            ' The two animations are chained. The second starts only after the
                            ' first is found playing and set to 0.1, and Level 10 begins once the
                            ' second is also playing.
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14464, TextTable.Slot1), TextTable.Invoke(52344, TextTable.Slot1), 1.0, EntityCheck.Slot1) Then
                                PedAnimator.Invoke(CType(_ped, GTA.Ped), TextTable.Invoke(14464, TextTable.Slot1), TextTable.Invoke(52344, TextTable.Slot1), 8.0, CType(48, Game.Animation.animFlags), False, 1.0, 0.21811197757721, True, "", -8.0, -1, False, PedAnimator.Slot1)
                            Else
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14464, TextTable.Slot1), TextTable.Invoke(52344, TextTable.Slot1), 0.1, EntityAnimator.Slot1)
                                If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97310, TextTable.Slot1), 1.0, EntityCheck.Slot1) Then
                                    PedAnimator.Invoke(CType(_ped, GTA.Ped), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97310, TextTable.Slot1), 8.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.201817327141762, True, "", -8.0, -1, False, PedAnimator.Slot1)
                                Else
                                    Level = 10
                                    EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97310, TextTable.Slot1), 0.1, EntityAnimator.Slot1)
                                    _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                                End If
                            End If

                        ElseIf Level = 10 Then
                            ' From Level 10 on, X is eased back toward 0, at 10% per frame here
                            ' and 15% in Levels 11 to 13.
                            _lastPosition.X = CSng(_lastPosition.X + (0.0F - _lastPosition.X) * 0.1)
                            Dim pushForce As Short = 10
                            If CType(Context, PedContext).IsGrounded Then
                                pushForce = 50
                            End If
                            EntityActions.Invoke(_ped, FloatMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_ped, PositionReader.Slot1), VectorOps.Slot2), pushForce, FloatMath.Slot1), EntityActions.Slot1)
                            checkTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            elapsed = TimeMath.Invoke(checkTime, _lastCheckTime, TimeMath.Slot1)
                            ' After more than 200 elapsed, both animations are sped up: the first
                            ' to 1.3, the second to 1.0.
                            If TimeSpanMath.Invoke(elapsed, TimeSpanMath.Slot1) > 200.0 Then
                                Level = 11
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14464, TextTable.Slot1), TextTable.Invoke(52344, TextTable.Slot1), 1.3, EntityAnimator.Slot1)
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97310, TextTable.Slot1), 1.0, EntityAnimator.Slot1)
                                _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            End If

                        ElseIf Level = 11 Then
                            ' From 15 at 15% per frame, X goes 12.75, then 10.84, then 9.21.
                            _lastPosition.X = CSng(_lastPosition.X + (0.0F - _lastPosition.X) * 0.15)
                            Dim pushForce As Short = 10
                            If CType(Context, PedContext).IsGrounded Then
                                pushForce = 50
                            End If
                            EntityActions.Invoke(_ped, FloatMath.Invoke(VectorOps.Invoke(Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.Invoke(_ped, PositionReader.Slot1), VectorOps.Slot2), pushForce, FloatMath.Slot1), EntityActions.Slot1)
                            ' Each frame that this check is False, Slot2 reapplies 0.408…. Levels
                            ' 12 and 13 do the same.
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97310, TextTable.Slot1), 0.408247093558312, EntityCheck.Slot1) Then
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97310, TextTable.Slot1), 0.408247093558312, EntityAnimator.Slot2)
                            End If
                            ' The downward launch fires when the first animation's 0.328… check
                            ' turns False. Level 12 then waits on 0.378….
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14464, TextTable.Slot1), TextTable.Invoke(52344, TextTable.Slot1), 0.32811197757721, EntityCheck.Slot1) Then
                                Level = 12
                                Dim direction As GTA.Math.Vector3 = GeometryHelper.Invoke(HeadingGetter.Invoke(_ped, HeadingGetter.Slot1), GeometryHelper.Slot1)
                                direction.Z = -1.0F
                                Dim force As Double = 1.0
                                Dim count As Integer = CInt(MathUtil2.Invoke(CType(CType(Context, PedContext).Config, PedSettings).HandsIndex * 0.5, MathUtil2.Slot1))
                                If IsFleeing Then
                                    force = 3.0
                                    count = CInt(MathUtil2.Invoke(count * 1.5, MathUtil2.Slot1))
                                End If
                                If CType(Context, PedContext).IsGrounded Then
                                    force *= 3.0
                                End If
                                IsLocked = False
                                FollowTasks.Invoke(Context, CType(HeldEntity, GTA.Entity), True, FollowTasks.Slot1)
                                ' The factor is 25 here against 12 in the Level 4 launch. So force
                                ' 1, 3, or 9 gives 25, 75, or 225.
                                Holder31.Invoke(Context, CType(HeldEntity, GTA.Entity), direction, 25.0 * force, count, 1.0, 0.0, 1.0, Holder31.Holder31Slot01)
                                AreaPush.Invoke(2, 0.12 * CType(CType(Context, PedContext).Config, PedSettings).JumpHeight, PositionReader.Invoke(_ped, PositionReader.Slot1), 20.0, AreaPush.Slot1)
                                _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            End If

                        ElseIf Level = 12 Then
                            _lastPosition.X = CSng(_lastPosition.X + (0.0F - _lastPosition.X) * 0.15)
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97310, TextTable.Slot1), 0.408247093558312, EntityCheck.Slot1) Then
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97310, TextTable.Slot1), 0.408247093558312, EntityAnimator.Slot2)
                            End If
                            ' On passing this check, Level 13 starts and the first animation is
                            ' slowed to 0.1.
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14464, TextTable.Slot1), TextTable.Invoke(52344, TextTable.Slot1), 0.37811197757721, EntityCheck.Slot1) Then
                                Level = 13
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14464, TextTable.Slot1), TextTable.Invoke(52344, TextTable.Slot1), 0.1, EntityAnimator.Slot1)
                                _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            End If

                        ElseIf Level = 13 Then
                            _lastPosition.X = CSng(_lastPosition.X + (0.0F - _lastPosition.X) * 0.15)
                            If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97310, TextTable.Slot1), 0.408247093558312, EntityCheck.Slot1) Then
                                EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13334, TextTable.Slot1), TextTable.Invoke(97310, TextTable.Slot1), 0.408247093558312, EntityAnimator.Slot2)
                            End If
                            checkTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            elapsed = TimeMath.Invoke(checkTime, _lastCheckTime, TimeMath.Slot1)
                            ' After more than 400, any of the four flags moves to Level 14. With
                            ' none set, Holder30 is called with False here.
                            If TimeSpanMath.Invoke(elapsed, TimeSpanMath.Slot1) > 400.0 Then
                                If _isArmed OrElse _isAggressive OrElse _isPaused OrElse _isLooping Then
                                    Level = 14
                                    _lastCheckTime = ClockHelper.Invoke(ClockHelper.Slot1)
                                Else
                                    Holder30.Invoke(Me, False, Holder30.Holder30Slot08)
                                End If
                            End If

                        ElseIf Level = 14 Then
                            checkTime = ClockHelper.Invoke(ClockHelper.Slot1)
                            elapsed = TimeMath.Invoke(checkTime, _lastCheckTime, TimeMath.Slot1)
                            ' The 1300 check is tested before the 300 check below. Past 1300 the
                            ' call is always Holder30 with False, after stamping _startTime.
                            If TimeSpanMath.Invoke(elapsed, TimeSpanMath.Slot1) > 1300.0 Then
                                _startTime = ClockHelper.Invoke(ClockHelper.Slot1)
                                Holder30.Invoke(Me, False, Holder30.Holder30Slot08)
                            Else
                                ' Z is dropped and the horizontal part is scaled by 0.98 each
                                ' frame. If nothing else changes it, 10 frames leave 0.98^10 ≈
                                ' 0.82 of it.
                                Dim velocity As GTA.Math.Vector3 = PositionReader.Invoke(_ped, PositionReader.Slot2)
                                velocity.Z = 0.0F
                                EntityActions.Invoke(_ped, FloatMath.Invoke(velocity, 0.98F, FloatMath.Slot1), EntityActions.Slot1)
                                ' Another chained pair. The first animation is held at 0.909 once
                                ' playing, then the second is started, or set to 1.0 once it is
                                ' playing.
                                If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13916, TextTable.Slot1), TextTable.Invoke(97372, TextTable.Slot1), 1.0, EntityCheck.Slot1) Then
                                    PedAnimator.Invoke(CType(_ped, GTA.Ped), TextTable.Invoke(13916, TextTable.Slot1), TextTable.Invoke(97372, TextTable.Slot1), 2.0, CType(48, Game.Animation.animFlags), False, 1.0, 0.909, True, "", -8.0, -1, False, PedAnimator.Slot1)
                                Else
                                    EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(13916, TextTable.Slot1), TextTable.Invoke(97372, TextTable.Slot1), 0.909, EntityAnimator.Slot2)
                                    If Not EntityCheck.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14284, TextTable.Slot1), TextTable.Invoke(53536, TextTable.Slot1), 1.0, EntityCheck.Slot1) Then
                                        PedAnimator.Invoke(CType(_ped, GTA.Ped), TextTable.Invoke(14284, TextTable.Slot1), TextTable.Invoke(53536, TextTable.Slot1), 1.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.Slot1)
                                    Else
                                        EntityAnimator.Invoke(CType(_ped, GTA.Entity), TextTable.Invoke(14284, TextTable.Slot1), TextTable.Invoke(53536, TextTable.Slot1), 1.0, EntityAnimator.Slot1)
                                    End If
                                End If
                                checkTime = ClockHelper.Invoke(ClockHelper.Slot1)
                                elapsed = TimeMath.Invoke(checkTime, _lastCheckTime, TimeMath.Slot1)
                                ' Between 300 and 1300, any of the four flags leads to Holder30
                                ' with True. All four branches make the same call, so their order
                                ' does not matter. With no flag set, this stage keeps running
                                ' until 1300.
                                If TimeSpanMath.Invoke(elapsed, TimeSpanMath.Slot1) > 300.0 Then
                                    If _isArmed Then
                                        Holder30.Invoke(Me, True, Holder30.Holder30Slot08)
                                    ElseIf _isAggressive Then
                                        Holder30.Invoke(Me, True, Holder30.Holder30Slot08)
                                    ElseIf _isPaused Then
                                        Holder30.Invoke(Me, True, Holder30.Holder30Slot08)
                                    ElseIf _isLooping Then
                                        Holder30.Invoke(Me, True, Holder30.Holder30Slot08)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End Sub
            End Class
        End Class
    End Class
End Namespace
