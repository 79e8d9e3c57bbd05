' Runs a staged follow routine on a target ped, plus a guard state that only tracks when it
' started and whether it has run too long. FollowTask.UpdateTarget is called repeatedly. Each call
' rereads the target from the PedContext and ends the task if the target fails its checks. It then
' moves Level forward one step at a time from 1 to 6, stamping _lastHitTime at most transitions so
' that the next stage's wait and the shared 2000 watchdog count from that moment. Halt puts Level
' back to 0 and restores StepIndex and WaitSeconds, which the Level 4 step reads. GuardTask only
' starts from Level 0 and reports its state from Level, plus _lastAttackTime.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Public Class FollowTask
                Inherits StateBase

                ''' <summary>
                ''' Shared by all FollowTask instances and read only through HasNoActiveState and
                ''' GetActiveState below.
                ''' </summary>
                Friend Shared _activeState As Object

                ''' <summary>
                ''' This is the only method in the class that moves Level forward. The target check
                ''' and the timeout above the Select Case can end the task before any stage code
                ''' runs, and each ending here goes through Holder30.lta with Holder30Slot09.
                ''' </summary>
                Public Overrides Sub UpdateTarget()
                    Dim now As Date
                    Dim elapsed As TimeSpan

                    Holder12.lqh(Me, Holder12.Holder12Slot18)
                    ' The target is reread from the context on every call, so a target changed on
                    ' the PedContext is used on the next update without a restart.
                    _pendingTarget = DirectCast(Context, PedContext).Target

                    ' This check runs before the Level test, so even a task sitting at Level 0
                    ' ends when the target fails either query.
                    Dim isGone As Boolean = PedQuery.jpn(_pendingTarget, PedQuery.jou) OrElse Not ActionCheck.jev(_pendingTarget, ActionCheck.jee)
                    If isGone Then
                        Holder30.lta(Me, True, Holder30.Holder30Slot09)
                        Return
                    End If

                    ' Level 0 means not started (Halt sets it), so nothing past this point runs.
                    If Level <= 0 Then Return

                    ' Stages 2 to 6 share one watchdog. _lastHitTime is first stamped when Level 1
                    ' moves to 2, and once the elapsed value passes 2000 the task ends before the
                    ' stage code runs. Moving from 3 to 4 takes no new stamp, so during Level 4
                    ' the watchdog still counts from the 2 to 3 transition.
                    If Level > 1 Then
                        now = ClockHelper.iat(ClockHelper.ias)
                        elapsed = TimeMath.iav(now, _lastHitTime, TimeMath.iau)
                        If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 2000.0 Then
                            Holder30.lta(Me, True, Holder30.Holder30Slot09)
                            Return
                        End If

                        ' Only stages 2, 3 and 4 run these per-update calls; once the Level 4 step
                        ' fires and Level reaches 5, they stop.
                        If Level < 5 Then
                            If Not IsFleeing Then
                                PedEffects.kqx(Context, VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.iib(_pendingTarget, PositionReader.iht), VectorOps.isk), VectorMath.iyo), False, 10.0, PedEffects.kqw)
                            ElseIf Not IsInterrupted Then
                                ' Used only while fleeing and not interrupted: the same direction
                                ' value as the branch above goes through jxm, and its Z part is
                                ' then reduced by 45 before kjw applies it to the target.
                                Dim rotation As Vector3 = NativeLerp.jxm(VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.iib(_pendingTarget, PositionReader.iht), VectorOps.isk), VectorMath.iyo), 0.0, NativeLerp.jxl)
                                rotation.Z -= 45.0F
                                AttachUtil.kjw(DirectCast(_pendingTarget, Entity), rotation, 2, True, AttachUtil.kjv)
                            End If
                            ' Runs in stages 2 to 4 whether or not the ped is fleeing, and passes
                            ' True to lrf where the two calls above pass False.
                            EntityActions.izr(_pendingTarget, FloatMath.isf(VectorOps.isl(Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.iib(_pendingTarget, PositionReader.iht), VectorOps.isk), 10.0F, FloatMath.ise), EntityActions.izf)
                        End If

                        ' Set on every update while Level is above 1, so these context flags stay
                        ' True for the whole active part of the routine.
                        DirectCast(Context, PedContext).IsBlended = True
                        DirectCast(Context, PedContext).bik = True
                    End If

                    Select Case Level
                        Case 1
                            ' While the krj check with 2.0 is false and iio passes, Level 1 keeps
                            ' calling lqv, and the task ends if lqv returns False. As soon as
                            ' canHold fails, the routine moves to Level 2.
                            Dim canHold As Boolean = Not NativeVisibility.krj(Context, DirectCast(HeldEntity, Entity), 2.0, NativeVisibility.kri) AndAlso EntityChecker.iio(DirectCast(HeldEntity, Entity), EntityChecker.iie)
                            If canHold Then
                                If Not Holder19.lqv(Context, Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), DirectCast(HeldEntity, Entity), 80, 1.0, True, Holder19.Holder19Slot01) Then
                                    Holder30.lta(Me, True, Holder30.Holder30Slot09)
                                End If
                            Else
                                Level = 2
                                ' Offset is computed once here from HeldEntity and the target
                                ' position, with 1.15 passed through isf, and later stages do not
                                ' recompute it.
                                Offset = FloatMath.isf(BoneOps.isi(HeldEntity, PositionReader.iib(_pendingTarget, PositionReader.iht), BoneOps.ish), 1.15F, FloatMath.ise)
                                Holder12.lqh(Context, Holder12.Holder12Slot07)
                                ' First stamp of _lastHitTime; it starts both the 2000 watchdog
                                ' and the 300 wait in Level 2.
                                _lastHitTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 2
                            ' While iyd with 1.0 is false, iyf is issued again on every update;
                            ' the Else branch runs only once iyd passes.
                            If Not EntityCheck.iyd(DirectCast(_pendingTarget, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 1.0, EntityCheck.iyb) Then
                                ' The flags default to unk2_air and become 48 when the context's
                                ' IsActive2 is set.
                                Dim flags As Game.Animation.animFlags = Game.Animation.animFlags.unk2_air
                                If DirectCast(Context, PedContext).IsActive2 Then
                                    flags = CType(48, Game.Animation.animFlags)
                                End If
                                If Not IsFleeing Then
                                    PedAnimator.iyf(DirectCast(_pendingTarget, Ped), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 4.0 * DirectCast(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.128944628089666, True, "", -8.0, -1, False, PedAnimator.iye)
                                Else
                                    ' Fleeing doubles the multiplier. For example, a BlendSpeed of
                                    ' 1.5 gives 12.0 instead of 6.0.
                                    PedAnimator.iyf(DirectCast(_pendingTarget, Ped), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 8.0 * DirectCast(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.128944628089666, True, "", -8.0, -1, False, PedAnimator.iye)
                                End If
                            Else
                                EntityAnimator.iyn(DirectCast(_pendingTarget, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 0.1 * DirectCast(Context, PedContext).BlendTarget, EntityAnimator.iyk)
                                Dim finished As Boolean
                                ' Order matters here because llq with Slot14 is called only when
                                ' IsActive2 is set. The stage finishes at once without IsActive2,
                                ' at once when llq returns True, and otherwise after the elapsed
                                ' value since the Level 1 to 2 stamp passes 300.
                                If Not DirectCast(Context, PedContext).IsActive2 Then
                                    finished = True
                                ElseIf Holder04.llq(Context, Holder04.Holder04Slot14) Then
                                    finished = True
                                Else
                                    now = ClockHelper.iat(ClockHelper.ias)
                                    elapsed = TimeMath.iav(now, _lastHitTime, TimeMath.iau)
                                    finished = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 300.0
                                End If
                                If finished Then
                                    ' iyn is applied again with the same value as above, then
                                    ' _lastHitTime is restamped so that Level 3's wait starts
                                    ' here.
                                    Level = 3
                                    EntityAnimator.iyn(DirectCast(_pendingTarget, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 0.1 * DirectCast(Context, PedContext).BlendTarget, EntityAnimator.iyk)
                                    _lastHitTime = ClockHelper.iat(ClockHelper.ias)
                                End If
                            End If

                        Case 3
                            ' In this stage the result of llq is ignored; the call is simply made
                            ' on each update while IsActive2 is set.
                            If DirectCast(Context, PedContext).IsActive2 Then
                                Holder04.llq(Context, Holder04.Holder04Slot14)
                            End If
                            now = ClockHelper.iat(ClockHelper.ias)
                            elapsed = TimeMath.iav(now, _lastHitTime, TimeMath.iau)
                            ' The wait scales with lrk: if lrk returned 2, the threshold would be
                            ' 500. Fleeing skips the wait. If 250 times lrk goes above 2000, the
                            ' shared watchdog ends the task before this branch can fire.
                            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 250.0 * Holder26.lrk(Context, Holder26.Holder26Slot01) OrElse IsFleeing Then
                                Level = 4
                                EntityAnimator.iyn(DirectCast(_pendingTarget, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 1.5 * DirectCast(Context, PedContext).BlendTarget, EntityAnimator.iyk)
                            End If

                        Case 4
                            If DirectCast(Context, PedContext).IsActive2 Then
                                Holder04.llq(Context, Holder04.Holder04Slot13)
                            End If
                            ' The block below fires once, when iyd with 0.24 first returns false,
                            ' and sets Level to 5 so that it cannot repeat.
                            If Not EntityCheck.iyd(DirectCast(_pendingTarget, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 0.24, EntityCheck.iyb) Then
                                Level = 5
                                ' The direction comes from the target's heading through jih, with
                                ' Z then forced to 1.0.
                                Dim direction As Vector3 = GeometryHelper.jih(HeadingGetter.jgx(_pendingTarget, HeadingGetter.jgt), GeometryHelper.jif)
                                direction.Z = 1.0F
                                Dim force As Double = 1.0
                                ' count starts at the config's ArmsIndex, is then changed by the
                                ' fleeing adjustment below, and can be replaced by StepIndex after
                                ' the sound.
                                Dim count As Integer = DirectCast(DirectCast(Context, PedContext).Config, PedSettings).ArmsIndex
                                ' Fleeing triples the force and raises the count by half.
                                ' ArmsIndex 4 becomes igt(6.0), truncated by Fix. Clearing
                                ' IsLocked sends fleeing throws to the jhy call (the strong hit)
                                ' instead of the basic sound.
                                If IsFleeing Then
                                    force = 3.0
                                    count = CInt(Fix(MathUtil2.igt(count * 1.5, MathUtil2.ign)))
                                    IsLocked = False
                                End If

                                If IsLocked Then
                                    PlayHitSound(Context, TPunchHitSound.basic)
                                ElseIf IsFleeing Then
                                    FollowTasks.jhy(Context, DirectCast(HeldEntity, Entity), True, FollowTasks.jhx)
                                Else
                                    PlayHitSound(Context, TPunchHitSound.medium)
                                End If
                                ' Runs after every one of the three branches above.
                                HotkeyBinder.ifi(Me, 200, HotkeyBinder.iff)

                                ' A positive StepIndex replaces count outright, fleeing adjustment
                                ' included. Halt resets StepIndex to 0, so the config value
                                ' applies again after a halt.
                                If StepIndex > 0 Then
                                    count = StepIndex
                                End If
                                ' The strength argument is 12 × force × WaitSeconds. With
                                ' WaitSeconds at 1.0, that is 12.0 normally and 36.0 when fleeing.
                                Holder31.ltc(Context, DirectCast(HeldEntity, Entity), direction, 12.0 * force * WaitSeconds, count, 1.0, 0.0, 1.0, Holder31.Holder31Slot01)
                                ' The distance argument is 0.08 of the config's ThrowDistance, so
                                ' a ThrowDistance of 50 gives 4.0; it is passed together with the
                                ' target's position and 20.0.
                                AreaPush.lap(2, 0.08 * DirectCast(DirectCast(Context, PedContext).Config, PedSettings).ThrowDistance, PositionReader.iib(_pendingTarget, PositionReader.iht), 20.0, AreaPush.lao)
                                _lastSwingTime = ClockHelper.iat(ClockHelper.ias)
                                ' This restamp starts the Level 5 watchdog window from the moment
                                ' of the step.
                                _lastHitTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 5
                            If DirectCast(Context, PedContext).IsActive2 Then
                                Holder04.llq(Context, Holder04.Holder04Slot13)
                            End If
                            ' Level 5 waits until iyd fails at 0.2319…, then restamps so that
                            ' Level 6's delay counts from here.
                            If Not EntityCheck.iyd(DirectCast(_pendingTarget, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 0.231944628089666, EntityCheck.iyb) Then
                                Level = 6
                                _lastHitTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 6
                            If DirectCast(Context, PedContext).IsActive2 Then
                                Holder04.llq(Context, Holder04.Holder04Slot13)
                            End If
                            ' Fleeing halves the iyn value below. For example, a BlendTarget of
                            ' 2.0 gives 0.5 normally and 0.25 when fleeing.
                            Dim speed As Double = 1.0
                            If IsFleeing Then
                                speed = 0.5
                            End If
                            If Not EntityCheck.iyd(DirectCast(_pendingTarget, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 0.285944628089666, EntityCheck.iyb) Then
                                EntityAnimator.iyn(DirectCast(_pendingTarget, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 0.25 * DirectCast(Context, PedContext).BlendTarget * speed, EntityAnimator.iyk)
                            End If
                            ' The last stage ends the task by passing False where the other
                            ' endings pass True. It does so after 200 normally, or 500 when
                            ' fleeing, counted from the Level 5 to 6 stamp.
                            Dim delay As Short = 200
                            If IsFleeing Then
                                delay = 500
                            End If
                            now = ClockHelper.iat(ClockHelper.ias)
                            elapsed = TimeMath.iav(now, _lastHitTime, TimeMath.iau)
                            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > delay Then
                                Holder30.lta(Me, False, Holder30.Holder30Slot09)
                            End If
                    End Select
                End Sub

                ''' <summary>
                ''' The lta call runs on every Halt. The reset below runs only while Level is above
                ''' 0, so a second Halt does not repeat the context and SpeechHelper calls. The
                ''' reset puts StepIndex back to 0 and WaitSeconds back to 1.0, the values the Level
                ''' 4 step reads.
                ''' </summary>
                Public Overrides Sub Halt(enabled As Boolean)
                    Holder30.lta(Me, enabled, Holder30.Holder30Slot02)
                    If Level > 0 Then
                        Level = 0
                        StepIndex = 0
                        WaitSeconds = 1.0
                        Holder12.lqh(Context, Holder12.Holder12Slot07)
                        Holder27.lsf(Context, Holder27.Holder27Slot01)
                        SpeechHelper.izt(DirectCast(_pendingTarget, Ped), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 1.5, SpeechHelper.izs)
                    End If
                End Sub

                Friend Shared Function HasNoActiveState() As Boolean
                    ' Checks only for Nothing, not for the type of the stored object.
                    Return _activeState Is Nothing
                End Function

                ''' <summary>
                ''' DirectCast returns Nothing when _activeState is empty and throws
                ''' InvalidCastException if it holds anything other than a FollowTask.
                ''' </summary>
                Friend Shared Function GetActiveState() As FollowTask
                    Return DirectCast(_activeState, FollowTask)
                End Function

                ''' <summary>
                ''' Takes Object so that Context can be passed as is; the cast throws
                ''' InvalidCastException for any argument that is not a PedContext.
                ''' </summary>
                Friend Shared Sub PlayHitSound(target As Object, sound As TPunchHitSound)
                    DirectCast(target, PedContext).PlayHitSound(sound)
                End Sub

            End Class

            Partial Friend Class GuardTask
                Inherits StateBase

                ''' <summary>
                ''' Stamped in Restart when the guard starts.
                ''' </summary>
                Private _nextCheckTime As Date
                Private _cachedTarget As Object
                Private _lastAttackTime As Date
                Friend Shared PendingTask As Object

                ''' <summary>
                ''' Both Diagnostics2 calls run on every construction, after the base constructor.
                ''' </summary>
                Public Sub New(owner As PedContext, Optional slot As Integer = -1)
                    MyBase.New(owner, slot)
                    Diagnostics2.iad(Diagnostics2.hzj)
                    Diagnostics2.iad(Diagnostics2.hzk)
                End Sub

                ''' <summary>
                ''' Does nothing unless Level is 0 and the entity passes iio, so a guard that is
                ''' already engaged keeps its current HeldEntity. Starting clears Offset to a zero
                ''' vector.
                ''' </summary>
                Public Overrides Sub Restart(entity As Entity, Optional offset As Vector3 = Nothing)
                    Dim canStart As Boolean
                    If Level = 0 Then
                        canStart = EntityChecker.iio(entity, EntityChecker.iie)
                    Else
                        canStart = False
                    End If
                    If canStart Then
                        Level = 1
                        HeldEntity = entity
                        Me.Offset = New Vector3()
                        _nextCheckTime = ClockHelper.iat(ClockHelper.ias)
                    End If
                End Sub

                ''' <summary>
                ''' Level 1 counts as engaged but not as running, since IsRunning needs Level above
                ''' 1.
                ''' </summary>
                Public Function IsEngaged() As Boolean
                    Return Level > 0
                End Function

                ''' <summary>
                ''' Only levels above 4 can be overdue, and lower levels always return False. The
                ''' elapsed value since _lastAttackTime is compared with Priority, so with a
                ''' Priority of 3000, an elapsed value of 3001 returns True.
                ''' </summary>
                Public Overrides Function IsOverdue() As Boolean
                    Dim timedOut As Boolean
                    If Level > 4 Then
                        Dim now As Date = ClockHelper.iat(ClockHelper.ias)
                        Dim elapsed As TimeSpan = TimeMath.iav(now, _lastAttackTime, TimeMath.iau)
                        timedOut = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > Priority
                    Else
                        timedOut = False
                    End If
                    If timedOut Then
                        Return True
                    End If
                    Return False
                End Function

                Public Overrides Function IsRunning() As Boolean
                    Return Level > 1
                End Function

            End Class

        End Class

    End Class
End Namespace
