' Runs a punch as a staged sequence kept in Level, with HitStartTime marking when the current
' stage began. LightPunchState.UpdateTarget is called repeatedly and advances at most one stage
' per call: level 1 waits until the held entity passes the checks, level 2 starts the victim's
' animation, and levels 3 to 6 wait on elapsed time or animation checks. The hit itself (force,
' damage, sound) lands on the 4-to-5 transition. Halt resets Level to 0 and undoes the stage
' setup. HeavyPunchState accepts a Restart only when Level is 0 and answers pending, running and
' overdue queries from Level and timestamps.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Friend Class LightPunchState
                Inherits StateBase

                Public Overrides Sub UpdateTarget()
                    Holder12.lqh(Me, Holder12.Holder12Slot18)
                    ' Victim is re-read from the context on every update, so a change of target in
                    ' PedContext takes effect on the next call.
                    Victim = DirectCast(Context, PedContext).Target
                    ' The sequence is released when jpn holds or jev fails for the victim. Either
                    ' one hands off to Holder30.lta with True and skips all stage work.
                    Dim released As Boolean = PedQuery.jpn(Victim, PedQuery.jou) OrElse Not ActionCheck.jev(Victim, ActionCheck.jee)
                    If released Then
                        Holder30.lta(Me, True, Holder30.Holder30Slot11)
                        Return
                    End If
                    ' Level 0 or below means idle, so nothing further runs.
                    If Not (Level > 0) Then Return

                    ' From level 2 on, any stage that runs longer than 2000 ms from HitStartTime
                    ' ends the sequence. For example, 2100 ms after the last stamp, lta is called
                    ' with True. The stamp is not renewed on 3 to 4, so levels 3 and 4 share one
                    ' 2000 ms window.
                    If Level > 1 Then
                        Dim currentTime As Date = ClockHelper.iat(ClockHelper.ias)
                        Dim elapsed As TimeSpan = TimeMath.iav(currentTime, HitStartTime, TimeMath.iau)
                        If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 2000.0 Then
                            Holder30.lta(Me, True, Holder30.Holder30Slot11)
                            Return
                        End If
                        ' Only levels 2 to 4 reposition the victim, using a vector built from
                        ' Holder24.lrf and the victim's position. When not fleeing, kqx is used.
                        ' When fleeing and not interrupted, the victim is instead attached at a
                        ' lerped point.
                        If Level < 5 Then
                            If Not IsFleeing Then
                                PedEffects.kqx(Context, VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.iib(Victim, PositionReader.iht), VectorOps.isk), VectorMath.iyo), False, 10.0, PedEffects.kqw)
                            ElseIf Not IsInterrupted Then
                                Dim position As Vector3 = NativeLerp.jxm(VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.iib(Victim, PositionReader.iht), VectorOps.isk), VectorMath.iyo), 0.0, NativeLerp.jxl)
                                ' The lerped point is lowered by 45 on Z before it is passed to
                                ' AttachUtil.kjw.
                                position.Z -= 45.0F
                                AttachUtil.kjw(DirectCast(Victim, Entity), position, 2, True, AttachUtil.kjv)
                            End If
                            ' This runs for levels 2 to 4 whether or not the ped is fleeing, using
                            ' lrf with True this time.
                            EntityActions.izr(Victim, FloatMath.isf(VectorOps.isl(Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), PositionReader.iib(Victim, PositionReader.iht), VectorOps.isk), 10.0F, FloatMath.ise), EntityActions.izf)
                        End If
                        ' Both flags are set again on every update while Level is above 1.
                        DirectCast(Context, PedContext).IsBlended = True
                        DirectCast(Context, PedContext).IsCalm = True
                    End If

                    ' Only one case runs per call, so a Level set inside a case is handled on the
                    ' next update.
                    Select Case Level
                        Case 1
                            Dim blocked As Boolean
                            ' The held entity counts as unblocked whenever krj passes at 2.0; only
                            ' otherwise does iio decide.
                            If NativeVisibility.krj(Context, DirectCast(HeldEntity, Entity), 2.0, NativeVisibility.kri) Then
                                blocked = False
                            Else
                                blocked = EntityChecker.iio(DirectCast(HeldEntity, Entity), EntityChecker.iie)
                            End If
                            If blocked Then
                                ' While blocked, Level stays at 1. If lqv also fails, the sequence
                                ' ends with True; either way the update returns here.
                                Dim outOfReach As Boolean = Not Holder19.lqv(Context, Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), DirectCast(HeldEntity, Entity), 80, 1.0, True, Holder19.Holder19Slot01)
                                If outOfReach Then Holder30.lta(Me, True, Holder30.Holder30Slot11)
                                Return
                            End If
                            ' Entering level 2 stamps HitStartTime, which starts both the 2000 ms
                            ' guard and the 300 ms wait below.
                            Level = 2
                            Offset = FloatMath.isf(BoneOps.isi(HeldEntity, PositionReader.iib(Victim, PositionReader.iht), BoneOps.ish), 1.15F, FloatMath.ise)
                            Holder12.lqh(Context, Holder12.Holder12Slot07)
                            HitStartTime = ClockHelper.iat(ClockHelper.ias)

                        Case 2
                            ' If the victim's animation is not yet playing, it is started and the
                            ' call returns without advancing. Blend is 4 times BlendSpeed normally
                            ' and 8 times when fleeing. The flags are unk2_air, or raw value 48
                            ' when IsActive2 is set.
                            Dim notPlaying As Boolean = Not EntityCheck.iyd(DirectCast(Victim, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(97528, TextTable.iag), 1.0, EntityCheck.iyb)
                            If notPlaying Then
                                Dim flags As PedAnimations.animFlags = PedAnimations.animFlags.unk2_air
                                If DirectCast(Context, PedContext).IsActive2 Then flags = CType(48, PedAnimations.animFlags)
                                If Not IsFleeing Then
                                    PedAnimator.iyf(DirectCast(Victim, Ped), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(97528, TextTable.iag), 4.0 * DirectCast(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.0775195369124412, True, "", -8.0, -1, False, PedAnimator.iye)
                                Else
                                    PedAnimator.iyf(DirectCast(Victim, Ped), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(97528, TextTable.iag), 8.0 * DirectCast(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.137519536912441, True, "", -8.0, -1, False, PedAnimator.iye)
                                End If
                                Return
                            End If
                            EntityAnimator.iyn(DirectCast(Victim, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(97528, TextTable.iag), 0.1 * DirectCast(Context, PedContext).BlendTarget, EntityAnimator.iyk)
                            Dim advance As Boolean
                            ' With IsActive2 set and llq false, the stage waits more than 300 ms
                            ' from HitStartTime; in every other case it advances at once. For
                            ' example, at 250 ms elapsed it stays at level 2.
                            If DirectCast(Context, PedContext).IsActive2 AndAlso Not Holder04.llq(Context, Holder04.Holder04Slot14) Then
                                Dim currentTime As Date = ClockHelper.iat(ClockHelper.ias)
                                Dim elapsed As TimeSpan = TimeMath.iav(currentTime, HitStartTime, TimeMath.iau)
                                advance = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 300.0
                            Else
                                advance = True
                            End If
                            If advance Then
                                Level = 3
                                EntityAnimator.iyn(DirectCast(Victim, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(97528, TextTable.iag), 0.1 * DirectCast(Context, PedContext).BlendTarget, EntityAnimator.iyk)
                                HitStartTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 3
                            If DirectCast(Context, PedContext).IsActive2 Then Holder04.llq(Context, Holder04.Holder04Slot14)
                            Dim currentTime As Date = ClockHelper.iat(ClockHelper.ias)
                            Dim elapsed As TimeSpan = TimeMath.iav(currentTime, HitStartTime, TimeMath.iau)
                            ' The wait scales with lrk: a factor of 2 gives 500 ms. Fleeing skips
                            ' the wait entirely.
                            Dim advance As Boolean = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 250.0 * Holder26.lrk(Context, Holder26.Holder26Slot01) OrElse IsFleeing
                            If advance Then
                                Level = 4
                                EntityAnimator.iyn(DirectCast(Victim, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(97528, TextTable.iag), 1.5 * DirectCast(Context, PedContext).BlendTarget, EntityAnimator.iyk)
                            End If

                        Case 4
                            If DirectCast(Context, PedContext).IsActive2 Then Holder04.llq(Context, Holder04.Holder04Slot13)
                            ' Level 4 advances once iyd no longer passes with its threshold
                            ' argument.
                            Dim finished As Boolean = Not EntityCheck.iyd(DirectCast(Victim, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(97528, TextTable.iag), 0.137519536912441, EntityCheck.iyb)
                            If finished Then
                                Level = 5
                                ' The push direction comes from the victim's heading plus 60,
                                ' passed to jih, with Z forced to 0.1.
                                Dim direction As Vector3 = GeometryHelper.jih(HeadingGetter.jgx(Victim, HeadingGetter.jgt) + 60.0F, GeometryHelper.jif)
                                direction.Z = 0.1F
                                Dim force As Double = 1.0
                                ' Damage starts at the config's HeadIndex. Fleeing raises force
                                ' from 1 to 3, so the impulse goes from 12 to 36, and scales
                                ' damage by 1.5 through igt (20 becomes 30 before igt). It also
                                ' clears IsLocked so the branch below takes the fleeing path.
                                Dim damage As Integer = DirectCast(DirectCast(Context, PedContext).Config, PedSettings).HeadIndex
                                If IsFleeing Then
                                    force = 3.0
                                    damage = CInt(MathUtil2.igt(damage * 1.5, MathUtil2.ign))
                                    IsLocked = False
                                End If
                                ' Exactly one of the three branches runs: basic sound, the hit
                                ' (effect and strong sound), or medium sound.
                                If IsLocked Then
                                    ApplyHitSound(Context, PedContext.TPunchHitSound.basic)
                                ElseIf IsFleeing Then
                                    ' The fleeing path calls FollowTasks.jhy on the held entity
                                    ' and plays no hit sound.
                                    FollowTasks.jhy(Context, DirectCast(HeldEntity, Entity), True, FollowTasks.jhx)
                                Else
                                    ApplyHitSound(Context, PedContext.TPunchHitSound.medium)
                                End If
                                HotkeyBinder.ifi(Me, 200, HotkeyBinder.iff)
                                Holder31.ltc(Context, DirectCast(HeldEntity, Entity), direction, 12.0 * force, damage, 1.0, 0.0, 1.0, Holder31.Holder31Slot01)
                                ' The area push is scaled by 0.06 times ThrowDistance; for
                                ' example, a ThrowDistance of 50 gives 3.0.
                                AreaPush.lap(2, 0.06 * DirectCast(DirectCast(Context, PedContext).Config, PedSettings).ThrowDistance, PositionReader.iib(Victim, PositionReader.iht), 20.0, AreaPush.lao)
                                ' Both stamps are set from separate clock reads. HitStartTime
                                ' restarts stage timing for level 5.
                                HitEndTime = ClockHelper.iat(ClockHelper.ias)
                                HitStartTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 5
                            If DirectCast(Context, PedContext).IsActive2 Then Holder04.llq(Context, Holder04.Holder04Slot13)
                            Dim finished As Boolean = Not EntityCheck.iyd(DirectCast(Victim, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(97528, TextTable.iag), 0.247519536912441, EntityCheck.iyb)
                            If finished Then
                                Level = 6
                                Dim speed As Double = 1.0
                                If IsFleeing Then speed = 0.5
                                ' Blend is 0.25 times BlendTarget, halved when fleeing.
                                EntityAnimator.iyn(DirectCast(Victim, Entity), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(97528, TextTable.iag), 0.25 * DirectCast(Context, PedContext).BlendTarget * speed, EntityAnimator.iyk)
                                HitStartTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 6
                            If DirectCast(Context, PedContext).IsActive2 Then Holder04.llq(Context, Holder04.Holder04Slot13)
                            ' The final stage lingers 200 ms, or 500 ms when fleeing, then calls
                            ' lta with False, unlike the True used for release and timeout.
                            Dim delay As Short = 200
                            If IsFleeing Then delay = 500
                            Dim currentTime As Date = ClockHelper.iat(ClockHelper.ias)
                            Dim elapsed As TimeSpan = TimeMath.iav(currentTime, HitStartTime, TimeMath.iau)
                            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > delay Then
                                Holder30.lta(Me, False, Holder30.Holder30Slot11)
                            End If
                    End Select
                End Sub

                ''' <summary>
                ''' lta is always called with the caller's immediate flag. The cleanup runs only
                ''' when Level was above 0, so a second Halt skips it.
                ''' </summary>
                Public Overrides Sub Halt(immediate As Boolean)
                    Holder30.lta(Me, immediate, Holder30.Holder30Slot02)
                    If Level > 0 Then
                        Level = 0
                        ' This repeats the Holder12.lqh call made on entering level 2, alongside
                        ' lsf and izt on the victim.
                        Holder12.lqh(Context, Holder12.Holder12Slot07)
                        Holder27.lsf(Context, Holder27.Holder27Slot01)
                        SpeechHelper.izt(DirectCast(Victim, Ped), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(97528, TextTable.iag), 1.5, SpeechHelper.izs)
                    End If
                End Sub

                ''' <summary>
                ''' context must be a PedContext; DirectCast throws InvalidCastException for any
                ''' other type.
                ''' </summary>
                Friend Shared Sub ApplyHitSound(context As Object, sound As PedContext.TPunchHitSound)
                    DirectCast(context, PedContext).PlayHitSound(sound)
                End Sub
            End Class

            Partial Friend Class HeavyPunchState
                Inherits StateBase

                ''' <summary>
                ''' StartTime is set in Restart when a hit is accepted.
                ''' </summary>
                Private StartTime As Date
                Private Target As Object
                ''' <summary>
                ''' LastHitTime is the base for the IsOverdue timing.
                ''' </summary>
                Private LastHitTime As Date

                ''' <summary>
                ''' level is forwarded to the base with a default of -1; Restart accepts only Level
                ''' 0, so a Level of -1 rejects it.
                ''' </summary>
                Public Sub New(context As PedContext, Optional level As Integer = -1)
                    MyBase.New(context, level)
                    Diagnostics2.iad(Diagnostics2.hzj)
                    Diagnostics2.iad(Diagnostics2.hzk)
                End Sub

                ''' <summary>
                ''' The request is accepted only from Level 0 and only when iio passes for the
                ''' entity. A running or negative Level leaves all state untouched.
                ''' </summary>
                Public Overrides Sub Restart(entity As Entity, Optional position As Vector3 = Nothing)
                    Dim accepted As Boolean
                    If Level = 0 Then
                        accepted = EntityChecker.iio(entity, EntityChecker.iie)
                    Else
                        accepted = False
                    End If
                    If accepted Then
                        Level = 1
                        IsFleeing = False
                        IsInterrupted = False
                        HeldEntity = entity
                        ' Offset is cleared so that no value from an earlier hit carries over.
                        Offset = Nothing
                        StartTime = ClockHelper.iat(ClockHelper.ias)
                    End If
                End Sub

                ''' <summary>
                ''' This is true from level 1, unlike IsRunning, which needs level 2 or above.
                ''' </summary>
                Public Function HasPendingHit() As Boolean
                    Dim pending As Boolean = Level > 0
                    Return pending
                End Function

                ''' <summary>
                ''' This is only true past level 4, once the milliseconds since LastHitTime exceed
                ''' Priority. For example, Priority 500 with 600 ms elapsed returns True.
                ''' </summary>
                Public Overrides Function IsOverdue() As Boolean
                    Dim ready As Boolean
                    If Level > 4 Then
                        Dim currentTime As Date = ClockHelper.iat(ClockHelper.ias)
                        Dim elapsed As TimeSpan = TimeMath.iav(currentTime, LastHitTime, TimeMath.iau)
                        ready = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > Priority
                    Else
                        ready = False
                    End If
                    Return ready
                End Function

                Public Overrides Function IsRunning() As Boolean
                    ' Level 1, the waiting stage, does not count as running.
                    Dim active As Boolean = Level > 1
                    Return active
                End Function

            End Class

        End Class

    End Class
End Namespace
