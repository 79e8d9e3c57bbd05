' Runs one ped through a staged sequence held in Level, from 1 to 7, and moves at most one stage
' per UpdateTarget call because the stage branches form a single If/ElseIf chain. Each call takes
' a snapshot of the context's Target and blends Position toward a direction derived from
' Destination. It then runs the branch for the current Level, which plays or adjusts animations,
' pushes the target through EntityActions.izr and advances Level when an animation check, a
' distance or a timer condition holds. _startTime is reset on every stage change, and the stage
' timers measure from it. Holder30.lta is called with True on the failure and timeout paths, and
' with False only when the Level 7 timer runs out.
Imports System.Runtime.CompilerServices

Namespace App
Partial Public Class PedBehaviorScript
    Inherits GTA.Script

    Partial Friend Class PedContext

        Partial Friend Class ActivePedState
            Inherits StateBase

            <MethodImpl(MethodImplOptions.NoInlining)>
            Public Overrides Sub UpdateTarget()
                Holder12.lqh(Me, Holder12.Holder12Slot18)
                ' Every later call in this update uses this snapshot in _target, not
                ' Context.Target.
                _target = DirectCast(Context, PedContext).Target

                ' If either check on the target fails, Holder30.lta is called and the update stops
                ' before any stage logic or position change.
                If PedQuery.jpn(_target, PedQuery.jou) OrElse Not ActionCheck.jev(_target, ActionCheck.jee) Then
                    Holder30.lta(Me, True, Holder30.Holder30Slot04)
                    Return
                End If

                ' Reset on every call that gets past the target checks, including calls that stop
                ' at the Level guard below.
                TargetPosition = New GTA.Math.Vector3()

                ' Level 0 or below does nothing beyond the reset above.
                If Level <= 0 Then
                    Return
                End If

                zq.ktc(DirectCast(Context, PedContext).Data, True, 1.0, zq.ktb)

                ' In Levels 1 and 2, Destination follows HeldEntity here. Levels 3 and 4 refresh
                ' it inside their own branches. Levels 5 to 7 keep the last value.
                If Level < 3 Then
                    If EntityChecks.iio(HeldEntity, EntityChecks.iie) Then
                        Destination = EntityPosition.iib(HeldEntity, EntityPosition.iht)
                    End If
                End If

                ' The raw direction comes from Destination relative to the target's position,
                ' passed through VectorMath.iyt.
                Dim direction As GTA.Math.Vector3 = VectorMath.iyt(VectorOps.isl(Destination, EntityPosition.iib(_target, EntityPosition.iht), VectorOps.isk), VectorMath.iyo)

                ' When the context is active but HeldEntity fails its check, a fixed factory
                ' vector replaces the computed direction.
                If DirectCast(Context, PedContext).IsActive AndAlso Not EntityChecks.iio(HeldEntity, EntityChecks.iie) Then
                    direction = VectorFactory.imi(VectorFactory.ily)
                End If

                ' When the VectorCompare.jfr test of _aimOffset against the zero vector passes,
                ' the stored _aimOffset set in Level 1 overrides both values above.
                If VectorCompare.jfr(_aimOffset, New GTA.Math.Vector3(), VectorCompare.jfp) Then
                    direction = _aimOffset
                End If

                ' Position eases toward direction with a 0.1 factor on each update rather than
                ' jumping to it.
                Position = VectorOps.isl(Position, FloatMath.isf(VectorOps.isl(direction, Position, VectorOps.isk), 0.1F, FloatMath.ise), VectorOps.isj)

                If VectorCompare.jfr(TargetPosition, New GTA.Math.Vector3(), VectorCompare.jfp) AndAlso Level < 3 Then
                    _aimOffset2 = TargetPosition
                End If

                If Level > 1 Then
                    ' This shared guard covers Levels 2 and 4 to 7. Each of those stages gets a
                    ' 2000 budget measured from the _startTime reset on entry, and Level 3 is
                    ' exempt because it has its own 700 and 1000 limits.
                    If TimeSpanMath.iay(TimeMath.iav(Clock.iat(Clock.ias), _startTime, TimeMath.iau), TimeSpanMath.iaw) > 2000 AndAlso Level <> 3 Then
                        Holder30.lta(Me, True, Holder30.Holder30Slot04)
                        Return
                    End If
                    ' These three context flags are raised on every update from Level 2 onward.
                    DirectCast(Context, PedContext).IsBlended = True
                    DirectCast(Context, PedContext).IsCalm = True
                    DirectCast(Context, PedContext).IsDowned = True
                End If

                If Level > 3 Then
                    ' From Level 4 onward, EndTime is refreshed to the current clock on each
                    ' update.
                    DirectCast(Context, PedContext).EndTime = Clock.iat(Clock.ias)
                End If

                If Level = 1 Then
                    _aimOffset = direction
                    _lastPosition = New GTA.Math.Vector3()
                    PedEffects.kqx(Context, _aimOffset, False, 2.0, PedEffects.kqw)

                    ' If HeldEntity is valid but fails the visibility call at range 11.0,
                    ' Holder19.lqv is called on a point offset by 4 along a factory vector. If
                    ' that call returns False, the sequence is stopped with True.
                    If EntityChecks.iio(HeldEntity, EntityChecks.iie) AndAlso Not NativeVisibility.krj(Context, HeldEntity, 11.0, NativeVisibility.kri) Then
                        If Not Holder19.lqv(Context, VectorOps.isl(EntityPosition.iib(HeldEntity, EntityPosition.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 4.0F, FloatMath.ise), VectorOps.isj), Nothing, 40, 1.0, True, Holder19.Holder19Slot01) Then
                            Holder30.lta(Me, True, Holder30.Holder30Slot04)
                            Return
                        End If
                    Else
                        ' Otherwise Level moves to 2. The target gets HeldEntity's position, or a
                        ' zero vector when there is no valid entity, and the stage timer restarts.
                        Level = 2
                        If EntityChecks.iio(HeldEntity, EntityChecks.iie) Then
                            EntityActions.izr(_target, EntityPosition.iib(HeldEntity, EntityPosition.ihv), EntityActions.izf)
                        Else
                            EntityActions.izr(_target, New GTA.Math.Vector3(), EntityActions.izf)
                        End If
                        _startTime = Clock.iat(Clock.ias)
                    End If

                ElseIf Level = 2 Then
                    ' Levels 1 and 2 zero _lastPosition on every update, so the easing at the end
                    ' starts from zero when Level 3 begins.
                    _lastPosition = New GTA.Math.Vector3()
                    PedEffects.kqx(Context, _aimOffset, False, 2.0, PedEffects.kqw)
                    wt.khg(_target, 10.0, wt.khe)

                    ' The animation is started until the check at 1.0 passes. Then Level 3 begins
                    ' and the same animation is adjusted through EntityAnimator.iyn.
                    If Not EntityCheck.iyd(_target, HashLookup.iaj(13128, HashLookup.iag), HashLookup.iaj(97430, HashLookup.iag), 1.0, EntityCheck.iyb) Then
                        PedAnimator.iyf(_target, HashLookup.iaj(13128, HashLookup.iag), HashLookup.iaj(97430, HashLookup.iag), 2.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.04, True, "", -8.0, -1, False, PedAnimator.iye)
                    Else
                        Level = 3
                        EntityAnimator.iyn(_target, HashLookup.iaj(13128, HashLookup.iag), HashLookup.iaj(97430, HashLookup.iag), 1.0, EntityAnimator.iyk)
                        _startTime = Clock.iat(Clock.ias)
                    End If

                ElseIf Level = 3 Then
                    ' Each of Levels 3, 4 and 5 sets its own _aimOffset2, and the final block
                    ' eases _lastPosition toward it.
                    _aimOffset2 = New GTA.Math.Vector3(-45.0F, 0.0F, 0.0F)

                    If Not EntityCheck.iyd(_target, HashLookup.iaj(13128, HashLookup.iag), HashLookup.iaj(97430, HashLookup.iag), 0.08, EntityCheck.iyb) Then
                        ' The value from Chance.iwu is scaled by 0.0015 and added to 0.08. For
                        ' example, a value of 1 gives 0.0815.
                        EntityAnimator.iyn(_target, HashLookup.iaj(13128, HashLookup.iag), HashLookup.iaj(97430, HashLookup.iag), 0.08 + Chance.iwu(PedBehaviorScript.ChannelHandle, Chance.iwa) * 0.0015, EntityAnimator.iyl)
                    End If

                    If EntityChecks.iio(HeldEntity, EntityChecks.iie) Then
                        Destination = EntityPosition.iib(HeldEntity, EntityPosition.iht)
                    End If

                    ' The vector pushed to the target is scaled by 2 and then by the value from
                    ' Holder26.lrk.
                    EntityActions.izr(_target, FloatMath.isf(FloatMath.isf(VectorOps.isl(VectorOps.isl(VectorOps.isl(Destination, FloatMath.isf(_aimOffset, 10.0F, FloatMath.ise), VectorOps.isk), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 15.0F, FloatMath.ise), VectorOps.isj), EntityPosition.iib(_target, EntityPosition.iht), VectorOps.isk), 2.0F, FloatMath.ise), CSng(Holder26.lrk(Context, Holder26.Holder26Slot02)), FloatMath.ise), EntityActions.izf)

                    ' Level 4 starts after 700 from _startTime while _isAiming is set, or after
                    ' 1000 from Timestamp whatever _isAiming is.
                    If (TimeSpanMath.iay(TimeMath.iav(Clock.iat(Clock.ias), _startTime, TimeMath.iau), TimeSpanMath.iaw) > 700 AndAlso _isAiming) OrElse TimeSpanMath.iay(TimeMath.iav(Clock.iat(Clock.ias), Timestamp, TimeMath.iau), TimeSpanMath.iaw) > 1000 Then
                        Level = 4
                        _startTime = Clock.iat(Clock.ias)
                    End If

                ElseIf Level = 4 Then
                    _aimOffset2 = New GTA.Math.Vector3(-35.0F, 0.0F, 0.0F)

                    If EntityChecks.iio(HeldEntity, EntityChecks.iie) Then
                        Destination = EntityPosition.iib(HeldEntity, EntityPosition.iht)
                    End If

                    ' The push along the iyt-processed direction is scaled by 80, then by
                    ' _blendWeight, then by Holder26.lrk, so it grows as _blendWeight rises.
                    EntityActions.izr(_target, FloatMath.isf(FloatMath.isf(FloatMath.isf(VectorMath.iyt(VectorOps.isl(Destination, EntityPosition.iib(_target, EntityPosition.iht), VectorOps.isk), VectorMath.iyo), 80.0F, FloatMath.ise), CSng(_blendWeight), FloatMath.ise), CSng(Holder26.lrk(Context, Holder26.Holder26Slot02)), FloatMath.ise), EntityActions.izf)

                    ' _blendWeight rises by 0.15 per update while below 1. Starting from 0 it
                    ' takes seven updates and ends near 1.05, so it can pass 1.
                    If _blendWeight < 1.0 Then
                        _blendWeight += 0.15
                    End If

                    If Not EntityCheck.iyd(_target, HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 1.0, EntityCheck.iyb) Then
                        PedAnimator.iyf(_target, HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 4.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.265200005471707, True, "", -8.0, -1, False, PedAnimator.iye)
                    Else
                        EntityAnimator.iyn(_target, HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.265200005471707, EntityAnimator.iyl)
                    End If

                    ' _isArmed is refreshed each update at range 2.0, while the stage change below
                    ' uses range 1.0.
                    _isArmed = NativeVisibility.krj(Context, HeldEntity, 2.0, NativeVisibility.kri)

                    ' Level 5 starts once the target is within 1.5 of Destination or the range 1.0
                    ' visibility call passes.
                    If VectorDistance.iir(EntityPosition.iib(_target, EntityPosition.iht), Destination, VectorDistance.iip) < 1.5 OrElse NativeVisibility.krj(Context, HeldEntity, 1.0, NativeVisibility.kri) Then
                        Level = 5
                        EntityActions.izr(_target, FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 2.0F, FloatMath.ise), EntityActions.izf)
                        _startTime = Clock.iat(Clock.ias)
                    End If

                ElseIf Level = 5 Then
                    _aimOffset2 = New GTA.Math.Vector3()
                    ' Levels 5 and 6 push toward the same point, Destination offset by 0.5 along a
                    ' factory vector, scaled by 15 and by Holder26.lrk.
                    EntityActions.izr(_target, FloatMath.isf(FloatMath.isf(VectorOps.isl(VectorOps.isl(Destination, FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 0.5F, FloatMath.ise), VectorOps.isj), EntityPosition.iib(_target, EntityPosition.iht), VectorOps.isk), 15.0F, FloatMath.ise), CSng(Holder26.lrk(Context, Holder26.Holder26Slot02)), FloatMath.ise), EntityActions.izf)

                    If Not EntityCheck.iyd(_target, HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 1.0, EntityCheck.iyb) Then
                        PedAnimator.iyf(_target, HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 8.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.265200005471707, True, "", -8.0, -1, False, PedAnimator.iye)
                    Else
                        Level = 6
                        EntityAnimator.iyn(_target, HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.265200005471707, EntityAnimator.iyl)
                        ' Entering Level 6 adjusts the animation twice, through the iyl and iyk
                        ' variants with different values.
                        EntityAnimator.iyn(_target, HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 2.0, EntityAnimator.iyk)
                        _startTime = Clock.iat(Clock.ias)
                    End If

                ElseIf Level = 6 Then
                    EntityActions.izr(_target, FloatMath.isf(FloatMath.isf(VectorOps.isl(VectorOps.isl(Destination, FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 0.5F, FloatMath.ise), VectorOps.isj), EntityPosition.iib(_target, EntityPosition.iht), VectorOps.isk), 15.0F, FloatMath.ise), CSng(Holder26.lrk(Context, Holder26.Holder26Slot02)), FloatMath.ise), EntityActions.izf)

                    If Not EntityCheck.iyd(_target, HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.337617418766022, EntityCheck.iyb) Then
                        EntityAnimator.iyn(_target, HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.337617418766022 + Chance.iwu(PedBehaviorScript.ChannelHandle, Chance.iwa) * 0.0025, EntityAnimator.iyl)
                        ' _isEvading is cleared here, so the HotkeyBinder and Holder27 calls run
                        ' at most once per raised flag.
                        If _isEvading Then
                            _isEvading = False
                            HotkeyBinder.ifi(Me, 200, HotkeyBinder.iff)
                            Holder27.lsf(Me, Holder27.Holder27Slot11)
                        End If
                    End If

                    ' After 600 in Level 6, Level 7 starts and the timer restarts.
                    If TimeSpanMath.iay(TimeMath.iav(Clock.iat(Clock.ias), _startTime, TimeMath.iau), TimeSpanMath.iaw) > 600 Then
                        Level = 7
                        EntityAnimator.iyn(_target, HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.8, EntityAnimator.iyk)
                        _startTime = Clock.iat(Clock.ias)
                    End If

                ElseIf Level = 7 Then
                    EntityActions.izr(_target, FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 2.0F, FloatMath.ise), EntityActions.izf)

                    If TimeSpanMath.iay(TimeMath.iav(Clock.iat(Clock.ias), _startTime, TimeMath.iau), TimeSpanMath.iaw) > 300 Then
                        ' Level 7 is the only stage that calls Holder30.lta with False, after 300
                        ' from _startTime.
                        Holder30.lta(Me, False, Holder30.Holder30Slot04)
                    End If
                End If

                If Level > 2 Then
                    ' From Level 3 onward, _lastPosition eases toward _aimOffset2 with a 0.1
                    ' factor on each update.
                    _lastPosition = VectorOps.isl(_lastPosition, FloatMath.isf(VectorOps.isl(_aimOffset2, _lastPosition, VectorOps.isk), 0.1F, FloatMath.ise), VectorOps.isj)
                    Dim flatOffset As GTA.Math.Vector3 = _aimOffset
                    ' Z is zeroed on a copy, so _aimOffset itself keeps its height.
                    flatOffset.Z = 0.0F
                    AttachUtil.kjw(_target, VectorOps.isl(NativeLerp.jxm(flatOffset, 0.0, NativeLerp.jxl), _lastPosition, VectorOps.isj), 2, True, AttachUtil.kjv)
                End If
            End Sub
        End Class
    End Class
End Class
End Namespace
