' Runs a per-tick, phase-driven routine for one PedContext. Phase 0 means idle. In phase 1, Target
' is pushed toward a waypoint until it arrives. That switches to phase 2 and restarts the
' LastCheck2 timer. Phase 2 hands the Anchor off, either through za or by marking Anchor2 as
' fleeing. Release puts the context back to phase 0, so UpdateAgent does nothing until Phase is
' set positive again. ClearActions empties the action collections.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports NAudio
Imports System.Runtime.CompilerServices
Imports DirectShowLib

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class PedContext

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub UpdateAgent()
            ' Phase 0 is the released state, so the whole routine is skipped.
            If Phase > 0 Then
                IsFinished2 = True
                IsBlended = True
                ' LastUpdate2 is stamped on every tick, but the timeout below is measured from
                ' LastCheck2, which this method resets only when phase 1 completes.
                LastUpdate2 = ClockHelper.iat(ClockHelper.ias)

                Dim now As DateTime = ClockHelper.iat(ClockHelper.ias)
                Dim elapsed As TimeSpan = TimeMath.iav(now, LastCheck2, TimeMath.iau)

                ' The context aborts when more than 3000 has elapsed, or when Anchor fails its
                ' check. A lost Anchor is tolerated while previewing or once HasStarted is set.
                Dim expired As Boolean = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 3000 OrElse (Not EntityChecker.iio(Anchor, EntityChecker.iie) AndAlso Not PedBehaviorScript.IsPreviewing AndAlso Not HasStarted)

                If expired Then
                    ' Passing True here marks expiry; phase 2 calls the same method with False.
                    AlertSystem.ken(Me, True, AlertSystem.ked)
                    Return
                End If

                Dim blocked As Boolean = RayCaster.kch(Target, 2, IntersectOptions.Map, 0.5, False, RayCaster.kcg)
                Dim ready As Boolean = ConditionChecker2.kqq(Me, ConditionChecker2.kpx) OrElse HasStarted
                ' HasStarted makes ready true even when the condition check fails, but a blocked
                ' ray always prevents movement.
                Dim canMove As Boolean = Not blocked AndAlso ready

                If Phase = 1 Then
                    ' The arrival range widens from 2 to 4 when the context cannot move, so
                    ' arrival is easier to reach while stuck.
                    Dim range As Double = 2
                    If Not canMove Then
                        range = 4
                    End If

                    Dim waypoint As Vector3
                    ' The waypoint comes from the first match in this order: Anchor's position,
                    ' then BasePosition2 when both active flags are set, then a point derived from
                    ' a bone on Target.
                    If EntityChecker.iio(Anchor, EntityChecker.iie) Then
                        waypoint = PositionReader.iib(Anchor, PositionReader.iht)
                    ElseIf IsActive AndAlso IsActive2 Then
                        waypoint = BasePosition2
                    Else
                        waypoint = VectorMath.iyt(VectorOps.isl(BoneOps.isi(Target, FloatMath.isf(VectorFactory.imi(VectorFactory.ils), 0.5F, FloatMath.ise), BoneOps.isg), VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), VectorMath.iyq)
                    End If

                    ' With a valid Anchor, arrival means the visibility test within range
                    ' succeeds. Without one, arrival means Target is within 1.5 of the waypoint.
                    Dim shouldMove As Boolean = (EntityChecker.iio(Anchor, EntityChecker.iie) AndAlso Not NativeVisibility.krj(Me, Anchor, range, NativeVisibility.krh)) OrElse (Not EntityChecker.iio(Anchor, EntityChecker.iie) AndAlso DistanceCalc.iir(PositionReader.iib(Target, PositionReader.iht), waypoint, DistanceCalc.iip) > 1.5)

                    If shouldMove Then
                        Offset2 = VectorMath.iyt(VectorOps.isl(waypoint, PositionReader.iib(Target, PositionReader.iht), VectorOps.isk), VectorMath.iyo)

                        ' Only levels 4 to 6 push Target. Level 5 starts from 50 and the others
                        ' from 140. If Chance returns 0.8 at level 5, speed becomes 40 and the
                        ' force call receives 44.
                        If Level = 4 OrElse Level = 5 OrElse Level = 6 Then
                            Dim speed As Double = 140
                            If Level = 5 Then
                                speed = 50
                            End If

                            If Level > 3 Then
                                speed *= Chance.iwu(Me, Chance.iwj)
                                ForceApplier2.knz(Me, speed * 1.1, False, ForceApplier2.knx)

                                If Level = 6 Then
                                    ' Level 6 requires Target to be a Ped, or the cast throws. It
                                    ' applies the scaled offset through a 0.1 factor combined with
                                    ' current readings, instead of applying it directly.
                                    Dim ped As Ped = DirectCast(Target, Ped)
                                    EntityActions.izr(Target, VectorOps.isl(PositionReader.iib(ped, PositionReader.ihv), FloatMath.isf(VectorOps.isl(FloatMath.isf(Offset2, CSng(speed), FloatMath.ise), PositionReader.iib(Target, PositionReader.ihv), VectorOps.isk), 0.1F, FloatMath.ise), VectorOps.isj), EntityActions.izf)
                                Else
                                    EntityActions.izr(Target, FloatMath.isf(Offset2, CSng(speed), FloatMath.ise), EntityActions.izf)
                                End If
                            End If
                        End If
                    Else
                        ' Arrival advances to phase 2 and restarts the timeout window.
                        Phase = 2

                        If EntityChecker.iio(Anchor, EntityChecker.iie) Then
                            EntityActions.izr(Target, PositionReader.iib(Anchor, PositionReader.ihv), EntityActions.izf)
                        End If

                        LastCheck2 = ClockHelper.iat(ClockHelper.ias)
                    End If

                ElseIf Phase = 2 Then
                    Dim pursuer As Entity = Anchor

                    If EntityChecker.iio(pursuer, EntityChecker.iie) Then
                        ' When Anchor is invalid, the last recorded TargetPosition2 is kept and
                        ' reused below.
                        TargetPosition2 = PositionReader.iib(pursuer, PositionReader.ihv)
                    End If

                    Dim running As Boolean = IsRunning2

                    AlertSystem.ken(Me, False, AlertSystem.ked)
                    ScriptBinder.kpv(Me, ScriptBinder.kpc)

                    If Not canMove Then
                        EntityActions.izr(Target, TargetPosition2, EntityActions.izf)
                    End If

                    ' canMove already implies not blocked, so this condition reduces to not
                    ' blocked.
                    If Not blocked OrElse canMove Then
                        ActionInvoker.itl(Me, True, False, ActionInvoker.ith)
                    End If

                    ClimbRate = 0

                    ' Engagement needs canMove, plus either a valid pursuer or ready, plus either
                    ' not running or no valid pursuer.
                    Dim engaged As Boolean = canMove AndAlso (EntityChecker.iio(pursuer, EntityChecker.iie) OrElse ready) AndAlso (Not running OrElse Not EntityChecker.iio(pursuer, EntityChecker.iie))

                    If engaged Then
                        za.kqz(BankKey, pursuer, 2, za.kqy)
                    ElseIf EntityChecker.iio(pursuer, EntityChecker.iie) Then
                        zf.krn(Anchor2, pursuer, New Vector3(), True, zf.krk)
                        uj.kah(Anchor2, pursuer, New Vector3(), uj.kaa)
                        ' Anchor2 must be a StateBase, or these casts throw.
                        DirectCast(Anchor2, PedBehaviorScript.PedContext.StateBase).IsFleeing = True
                        DirectCast(Anchor2, PedBehaviorScript.PedContext.StateBase).IsInterrupted = True
                    End If
                End If
            End If
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub ClearActions()
            ' ClearMarkers is used for three of the four collections, while ActiveActions is
            ' cleared directly.
            ClearMarkers(Entries)
            ActiveActions.Clear()
            ClearMarkers(ExitActions)
            ClearMarkers(ResetActions)
            ScriptBinder.kpv(Me, ScriptBinder.kpl)
            ScriptBinder.kpv(Me, ScriptBinder.kpm)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub Release(ByVal notify As Boolean)
            If Phase > 0 Then
                Phase = 0
                HasStarted = False
                Anchor = Nothing

                ' The notification is sent only when it is requested and IsActive2 is set.
                If notify AndAlso IsActive2 Then
                    ActionInvoker.itl(Me, True, False, ActionInvoker.ith)
                End If
            End If
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub Initialize()
            If Not HasWarned Then
                HasWarned = True
            End If
        End Sub
    End Class
End Class
End Namespace
