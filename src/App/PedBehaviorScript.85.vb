' Drives a ped's grab-and-strike sequence as a state machine keyed on Level, plus a light punch
' state that shares the same Level-based lifecycle. GuardTask.UpdateTarget first re-reads the
' target from the context and ends the task if the target fails its checks. It then advances Level
' from 1 to 6, gating each step on checks of one shared TextTable animation pair and on time
' elapsed since _nextCheckTime. Halt resets an active task to Level 0 and undoes its context
' changes. LightPunchState arms itself through Restart, and IsMoving, IsRunning and IsOverdue are
' all derived from Level.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class PedContext

        Partial Friend Class GuardTask
            Inherits StateBase

            ''' <summary>
            ''' Advances the guard sequence by at most one level per call; every exit that ends the
            ''' task goes through Holder30.lta with Holder30Slot10.
            ''' </summary>
            Public Overrides Sub UpdateTarget()
                Dim targetGone As Boolean
                Dim currentTime As System.DateTime
                Dim elapsed As System.TimeSpan

                Holder12.lqh(Me, Holder12.Holder12Slot18)
                ' _cachedTarget is refreshed from the context on every call, so all later steps
                ' here and in Halt act on the most recent Target.
                _cachedTarget = CType(Context, PedContext).Target

                ' The target counts as gone when PedQuery.jpn passes, or when ActionCheck.jev
                ' fails; either case ends the task before any Level logic runs.
                If Not PedQuery.jpn(_cachedTarget, PedQuery.jou) Then
                    targetGone = Not ActionCheck.jev(_cachedTarget, ActionCheck.jee)
                Else
                    targetGone = True
                End If

                If targetGone Then
                    Holder30.lta(Me, True, Holder30.Holder30Slot10)
                    Return
                End If

                ' Level 0 or below means the task is not armed, so nothing else is done.
                If Level <= 0 Then
                    Return
                End If

                ' From Level 2 up, the task ends once more than 2000, as measured by
                ' TimeSpanMath.iay, has passed since _nextCheckTime. Because _nextCheckTime is
                ' reset at each of the transitions 1→2, 2→3, 4→5 and 5→6, this limits how long the
                ' sequence may stall between those resets.
                If Level > 1 Then
                    currentTime = ClockHelper.iat(ClockHelper.ias)
                    elapsed = TimeMath.iav(currentTime, _nextCheckTime, TimeMath.iau)
                    If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 2000.0 Then
                        Holder30.lta(Me, True, Holder30.Holder30Slot10)
                        Return
                    End If

                    ' Both branches derive their vector from the difference between the
                    ' Holder24.lrf point and the target position. When fleeing is false it goes to
                    ' PedEffects.kqx; when fleeing but not interrupted it is passed through
                    ' NativeLerp and applied to the target with AttachUtil.kjw.
                    If Not IsFleeing Then
                        PedEffects.kqx(Context, VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.iib(_cachedTarget, PositionReader.iht), VectorOps.isk), VectorMath.iyo), False, 10.0, PedEffects.kqw)
                    ElseIf Not IsInterrupted Then
                        Dim lookRotation As Vector3 = NativeLerp.jxm(VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.iib(_cachedTarget, PositionReader.iht), VectorOps.isk), VectorMath.iyo), 0.0, NativeLerp.jxl)
                        AttachUtil.kjw(CType(_cachedTarget, GTA.Entity), lookRotation, 2, True, AttachUtil.kjv)
                    End If

                    ' Below Level 5 the target is acted on every call. The input is (lrf point −
                    ' 0.35 × the iyt result − target position) × 10, so the correction grows with
                    ' the target's distance from that point.
                    If Level < 5 Then
                        EntityActions.izr(_cachedTarget, FloatMath.isf(VectorOps.isl(VectorOps.isl(Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), FloatMath.isf(VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.iib(_cachedTarget, PositionReader.iht), VectorOps.isk), VectorMath.iyo), 0.35F, FloatMath.ise), VectorOps.isk), PositionReader.iib(_cachedTarget, PositionReader.iht), VectorOps.isk), 10.0F, FloatMath.ise), EntityActions.izf)
                    End If

                    ' These flags are set again on every call at Level 2 and above, not only once
                    ' on entry.
                    CType(Context, PedContext).IsBlended = True
                    CType(Context, PedContext).IsCalm = True
                End If

                ' At Level 1 the first check uses a 2.0 argument. If it fails, Holder19.lqv is
                ' tried with 80 and 1.0, and the task ends only if that also fails. If it passes,
                ' Offset is recorded at a 1.15 scale and the timer starts for Level 2.
                If Level = 1 Then
                    If Not NativeVisibility.krj(Context, CType(HeldEntity, GTA.Entity), 2.0, NativeVisibility.kri) Then
                        If Not Holder19.lqv(Context, Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), CType(HeldEntity, GTA.Entity), 80, 1.0, True, Holder19.Holder19Slot01) Then
                            Holder30.lta(Me, True, Holder30.Holder30Slot10)
                        End If
                    Else
                        Level = 2
                        Offset = FloatMath.isf(BoneOps.isi(HeldEntity, PositionReader.iib(_cachedTarget, PositionReader.iht), BoneOps.ish), 1.15F, FloatMath.ise)
                        Holder12.lqh(Context, Holder12.Holder12Slot07)
                        _nextCheckTime = ClockHelper.iat(ClockHelper.ias)
                    End If

                ElseIf Level = 2 Then
                    ' While the animation check fails, the animation is reissued on every call.
                    ' Flag value 48 replaces unk2_air when IsActive2 is set.
                    If Not EntityCheck.iyd(CType(_cachedTarget, GTA.Entity), TextTable.iaj(15308, TextTable.iag), TextTable.iaj(47974, TextTable.iag), 1.0, EntityCheck.iyb) Then
                        Dim animFlag As PedAnimations.animFlags = PedAnimations.animFlags.unk2_air
                        If CType(Context, PedContext).IsActive2 Then
                            animFlag = CType(48, PedAnimations.animFlags)
                        End If
                        PedAnimator.iyf(CType(_cachedTarget, GTA.Ped), TextTable.iaj(15308, TextTable.iag), TextTable.iaj(47974, TextTable.iag), 4.0, animFlag, False, 1.0, 0.1158256123065951, True, "", -8.0, -1, False, PedAnimator.iye)
                    Else
                        EntityAnimator.iyn(CType(_cachedTarget, GTA.Entity), TextTable.iaj(15308, TextTable.iag), TextTable.iaj(47974, TextTable.iag), 0.1, EntityAnimator.iyk)

                        ' Level 3 is allowed when IsActive2 is off, or when Holder04.llq returns
                        ' true, or once more than 300 has elapsed. With IsActive2 on and llq
                        ' false, the step waits up to 300 but is also bound by the 2000 guard
                        ' above.
                        Dim readyForNext As Boolean
                        If Not CType(Context, PedContext).IsActive2 Then
                            readyForNext = True
                        ElseIf Holder04.llq(Context, Holder04.Holder04Slot14) Then
                            readyForNext = True
                        Else
                            currentTime = ClockHelper.iat(ClockHelper.ias)
                            elapsed = TimeMath.iav(currentTime, _nextCheckTime, TimeMath.iau)
                            readyForNext = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 300.0
                        End If

                        If readyForNext Then
                            Level = 3
                            EntityAnimator.iyn(CType(_cachedTarget, GTA.Entity), TextTable.iaj(15308, TextTable.iag), TextTable.iaj(47974, TextTable.iag), 0.1, EntityAnimator.iyk)
                            _nextCheckTime = ClockHelper.iat(ClockHelper.ias)
                        End If
                    End If

                ElseIf Level = 3 Then
                    ' Level 3 lasts exactly one call: it moves to Level 4 unconditionally and
                    ' passes 1.15 instead of 0.1 for the pair.
                    If CType(Context, PedContext).IsActive2 Then
                        Holder04.llq(Context, Holder04.Holder04Slot14)
                    End If
                    Level = 4
                    EntityAnimator.iyn(CType(_cachedTarget, GTA.Entity), TextTable.iaj(15308, TextTable.iag), TextTable.iaj(47974, TextTable.iag), 1.15, EntityAnimator.iyk)

                ElseIf Level = 4 Then
                    ' Level 4 waits until the check with the 0.2162 threshold fails, and only then
                    ' delivers the strike.
                    If Not EntityCheck.iyd(CType(_cachedTarget, GTA.Entity), TextTable.iaj(15308, TextTable.iag), TextTable.iaj(47974, TextTable.iag), 0.216193249702454, EntityCheck.iyb) Then
                        Level = 5
                        EntityAnimator.iyn(CType(_cachedTarget, GTA.Entity), TextTable.iaj(15308, TextTable.iag), TextTable.iaj(47974, TextTable.iag), 1.0, EntityAnimator.iyk)
                        EntityActions.izr(_cachedTarget, VectorFactory.imi(VectorFactory.ima), EntityActions.izf)

                        Dim pushVector As Vector3 = GeometryHelper.jih(HeadingGetter.jgx(_cachedTarget, HeadingGetter.jgt), GeometryHelper.jif)
                        ' The push direction comes from the target's heading, with Z forced
                        ' slightly negative.
                        pushVector.Z = -0.1F

                        ' IsLocked takes precedence: a locked hit plays the basic sound, a fleeing
                        ' hit calls FollowTasks instead of playing a sound, and any other hit
                        ' plays the medium sound.
                        If IsLocked Then
                            CType(Context, PedContext).PlayHitSound(PedContext.TPunchHitSound.basic)
                        ElseIf IsFleeing Then
                            FollowTasks.jhy(Context, CType(HeldEntity, GTA.Entity), True, FollowTasks.jhx)
                        Else
                            CType(Context, PedContext).PlayHitSound(PedContext.TPunchHitSound.medium)
                        End If

                        HotkeyBinder.ifi(Me, 200, HotkeyBinder.iff)

                        ' When fleeing, the force triples from 12 to 36 and the legs value is
                        ' scaled by 1.5; for example, LegsIndex 4 gives 6.0, and Fix drops any
                        ' fraction of igt's result. Fleeing also clears IsLocked.
                        Dim forceScale As Double = 1.0
                        Dim legsValue As Integer = CType(CType(Context, PedContext).Config, PedSettings).LegsIndex
                        If IsFleeing Then
                            forceScale = 3.0
                            legsValue = CInt(Fix(MathUtil2.igt(legsValue * 1.5, MathUtil2.ign)))
                            IsLocked = False
                        End If

                        Holder31.ltc(Context, CType(HeldEntity, GTA.Entity), pushVector, 12.0 * forceScale, legsValue, 2.0, 0.0, 1.0, Holder31.Holder31Slot01)
                        ' The second argument scales with ThrowDistance; for example, a
                        ' ThrowDistance of 50 gives 0.06 × 50 = 3.0.
                        AreaPush.lap(2, 0.06 * CType(CType(Context, PedContext).Config, PedSettings).ThrowDistance, PositionReader.iib(_cachedTarget, PositionReader.iht), 20.0, AreaPush.lao)
                        pushVector.Z += 10.0F

                        ' Both stamps are reset here, so the 2000 guard and Level 5 start counting
                        ' from the strike.
                        _lastAttackTime = ClockHelper.iat(ClockHelper.ias)
                        _nextCheckTime = ClockHelper.iat(ClockHelper.ias)
                    End If

                ElseIf Level = 5 Then
                    If CType(Context, PedContext).IsActive2 Then
                        Holder04.llq(Context, Holder04.Holder04Slot14)
                    End If
                    ' Level 5 waits for the check with the 0.2972 threshold to fail before
                    ' starting Level 6 and its timer.
                    If Not EntityCheck.iyd(CType(_cachedTarget, GTA.Entity), TextTable.iaj(15308, TextTable.iag), TextTable.iaj(47974, TextTable.iag), 0.2971739247322086, EntityCheck.iyb) Then
                        Level = 6
                        EntityAnimator.iyn(CType(_cachedTarget, GTA.Entity), TextTable.iaj(15308, TextTable.iag), TextTable.iaj(47974, TextTable.iag), 0.1, EntityAnimator.iyk)
                        _nextCheckTime = ClockHelper.iat(ClockHelper.ias)
                    End If

                ElseIf Level = 6 Then
                    If CType(Context, PedContext).IsActive2 Then
                        Holder04.llq(Context, Holder04.Holder04Slot14)
                    End If
                    ' Level 6 ends the task after more than 250 has elapsed. This is the only exit
                    ' that passes False to Holder30.lta; the others pass True.
                    currentTime = ClockHelper.iat(ClockHelper.ias)
                    elapsed = TimeMath.iav(currentTime, _nextCheckTime, TimeMath.iau)
                    If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 250.0 Then
                        Holder30.lta(Me, False, Holder30.Holder30Slot10)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Forwards _stopped to Holder30.lta first. The cleanup then runs only while Level is
            ''' above 0, so a repeated Halt does not repeat it.
            ''' </summary>
            Public Overrides Sub Halt(ByVal _stopped As Boolean)
                Holder30.lta(Me, _stopped, Holder30.Holder30Slot02)

                If Level > 0 Then
                    Level = 0
                    Holder12.lqh(Context, Holder12.Holder12Slot07)
                    Holder27.lsf(Context, Holder27.Holder27Slot01)
                    ' Uses the _cachedTarget stored by the last UpdateTarget call.
                    SpeechHelper.izt(CType(_cachedTarget, GTA.Ped), TextTable.iaj(15308, TextTable.iag), TextTable.iaj(47974, TextTable.iag), 1.5, SpeechHelper.izs)
                End If
            End Sub

        End Class


        Partial Friend Class LightPunchState
            Inherits StateBase

            ''' <summary>
            ''' The hit stamps are set by Restart and read by IsOverdue; Victim is not read in this
            ''' class.
            ''' </summary>
            Private HitStartTime As System.DateTime
            Private Victim As Object
            Private HitEndTime As System.DateTime

            Public Sub New(ByVal _actor As PedContext,
                            Optional ByVal AttackId As Integer = -1)
                MyBase.New(_actor, AttackId)

                Diagnostics2.iad(Diagnostics2.hzj)
                Diagnostics2.iad(Diagnostics2.hzk)
            End Sub


            ''' <summary>
            ''' Arms the punch only from Level 0 and only when EntityChecker.iio accepts the
            ''' attacker; otherwise the call changes nothing.
            ''' </summary>
            Public Overrides Sub Restart(ByVal Attacker As GTA.Entity,
                      Optional ByVal localPos As GTA.Math.Vector3 = Nothing)

                Dim result As Boolean
                If Level = 0 Then
                    result = EntityChecker.iio(Attacker, EntityChecker.iie)
                Else
                    result = False
                End If

                If result Then
                    Level = 1
                    IsFleeing = False
                    IsInterrupted = False
                    ' The attacker becomes HeldEntity, Offset is zeroed and both flags are
                    ' cleared, so no state carries over from an earlier punch.
                    HeldEntity = Attacker
                    Offset = New GTA.Math.Vector3()
                    HitStartTime = ClockHelper.iat(ClockHelper.ias)
                End If
            End Sub

            ''' <summary>
            ''' True for every armed level, whereas IsRunning also excludes Level 1.
            ''' </summary>
            Public Function IsMoving() As Boolean
                Return Level > 0
            End Function

            ''' <summary>
            ''' Reports overdue only past Level 4, when the time since HitEndTime, measured by
            ''' TimeSpanMath.iay, exceeds Priority.
            ''' </summary>
            Public Overrides Function IsOverdue() As Boolean
                If Level > 4 Then
                    Dim currentTime As System.DateTime = ClockHelper.iat(ClockHelper.ias)
                    Dim elapsed As System.TimeSpan = TimeMath.iav(currentTime, HitEndTime, TimeMath.iau)
                    Return TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > Priority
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
