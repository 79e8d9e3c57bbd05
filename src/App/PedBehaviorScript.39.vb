' Holds two PedContext routines that share the flight flag IsActive2 and a set of timestamps.
' ApplyFlightControls passes a chain of early-return gates, flips IsActive2, then either runs the
' exit steps or seeds the vertical-speed fields. ProcessTimedChecks turns the recency of several
' timestamps into boolean flags. While paused, it also calls ActionInvoker.itl, may enable the
' grab controller and applies the forced flight state. Both methods read IsPaused and IsActive2,
' so whether the other's paths are taken depends on the order in which they run.
Imports GTA
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class PedContext

        ''' <summary>
        ''' Passing o skips the retry counter, the throttle and several blocking checks. Passing s
        ''' enables the close-range exit and the ClimbRate seeding.
        ''' </summary>
        Public Sub ApplyFlightControls(Optional o As Boolean = False,
                                       Optional s As Boolean = False)

            Dim position As Vector3
            Dim hadTimer As Boolean
            Dim now As Date
            Dim elapsed As TimeSpan

            ' The method only continues when flight is already on or the context is paused.
            If Not IsActive2 AndAlso Not IsPaused Then Return

            If IsHeliMode Then Return

            If Not ActionCheck.jev(Target, ActionCheck.jee) Then Return

            ' While the PedQuery.jpn test holds, calls without o are counted, and only every
            ' LockedTargetId-th call gets through. For example, with LockedTargetId 3, the first
            ' two calls return and the third resets the count to 0 and continues.
            If PedQuery.jpn(Target, PedQuery.jou) Then
                If Not o Then
                    RetryCount += 1
                    If RetryCount >= DirectCast(Config, PedSettings).LockedTargetId Then
                        RetryCount = 0
                    Else
                        Return
                    End If
                End If
            Else
                ' Once the condition clears, the count restarts so the next lock starts from zero.
                RetryCount = 0
            End If

            If Not o AndAlso ActionRunner.kin(Me, ActionRunner.kia) AndAlso Not IsEngineStalled Then Return

            ' The autopilot flag is cleared and swallows exactly one call, so the following call
            ' can proceed.
            If IsAutopilot Then
                IsAutopilot = False
                Return
            End If

            If Not o Then
                now = ClockHelper.iat(ClockHelper.ias)
                elapsed = TimeMath.iav(now, LastUpdate2, TimeMath.iau)
                ' Non-forced calls are throttled against LastUpdate2, which is not written here,
                ' so the gate depends on whatever other code updates it.
                If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 1000 Then Return
            End If

            If Not o AndAlso IsDescending Then
                ScriptBinder.kpv(Me, ScriptBinder.kpc)
                Return
            End If

            ' When blocked at any Level other than 4, only IsCombatActive is set. At Level 4 the
            ' kpc step runs instead.
            If Not o AndAlso IsBlocked Then
                If Level <> 4 Then
                    IsCombatActive = True
                    Return
                End If
                ScriptBinder.kpv(Me, ScriptBinder.kpc)
                Return
            End If

            ' Every path that reaches this point runs kpc once before the remaining checks.
            ScriptBinder.kpv(Me, ScriptBinder.kpc)

            If Not o AndAlso IsActive2 AndAlso Not ActionCheck.jev(Data, ActionCheck.jeu) Then
            End If

            If ActionRunner.kin(Data, ActionRunner.kij) OrElse ActionRunner.kin(Data, ActionRunner.kig) Then Return

            ' These resets apply even when a later check returns before the toggle.
            LevelingSpeed = 0.5
            LastLevelTime = ClockHelper.iat(ClockHelper.ias)
            Velocity = GeometryHelper.jih(HeadingGetter.jgx(Target, HeadingGetter.jgt), GeometryHelper.jif)
            AnimationControl.irf(Target, False, AnimationControl.iqo)
            EntityCleanup.jjg(Target, EntityCleanup.jjc)
            EntityStateSetter.iuk(Target, True, True, EntityStateSetter.iui)

            If Not o AndAlso IsActive2 AndAlso ActionRunner.kin(Me, ActionRunner.kia) Then Return

            ' When s is set, flight is off and the target is closer than YawRate, kpn and kpe run
            ' instead of switching flight on.
            If s AndAlso Not IsActive2 AndAlso Distance3 < DirectCast(Config, PedSettings).YawRate Then
                ScriptBinder.kpv(Me, ScriptBinder.kpn)
                ScriptBinder.kpv(Me, ScriptBinder.kpe)
                Return
            End If

            ' Toggle Flight Mode
            '--------------------------------------------------------------------------

            IsActive2 = Not IsActive2

            ' The ConditionChecker2 test can cancel the toggle immediately, leaving flight off.
            If IsActive2 AndAlso ConditionChecker2.kqq(Me, ConditionChecker2.kqa) Then IsActive2 = False

            If IsActive2 AndAlso
               (PedQuery.jpn(Target, PedQuery.jox) OrElse
                PedQuery.jpn(Target, PedQuery.jpg) OrElse
                ConditionChecker2.kqq(Target, ConditionChecker2.kqb)) Then
                ControlUtil.kmv(Me, ControlUtil.kmu)
            End If

            ' Both blend flags are cleared on every toggle, whichever direction it goes.
            IsBlended = False
            IsRollingBack = False

            If IsNoseDown Then
                IsNoseDown = False
                PriorityHelper.ihm(TargetSpeed, PriorityHelper.ihj)
            End If

            ' The position and HasTimer are captured before kpo runs, so the branches below use
            ' the values from before that call.
            position = PositionReader.iib(Target, PositionReader.ihv)
            hadTimer = HasTimer

            ScriptBinder.kpv(Me, ScriptBinder.kpo)
            IsBraking = False
            ReferenceTime = ClockHelper.iat(ClockHelper.ias)

            ' This is the exit path. IsAlert ends up True exactly when the jou query is false at
            ' the moment flight turns off.
            If Not IsActive2 Then
                ScriptBinder.kpv(Me, ScriptBinder.kpf)
                IsBraking = True
                IsAlert = Not PedQuery.jpn(Target, PedQuery.jou)
                ScriptBinder.kpv(Me, ScriptBinder.kpp)
                Return
            End If

            ' On the entry path, kpf runs without the braking and alert changes made on exit.
            ScriptBinder.kpv(Me, ScriptBinder.kpf)

            ' Vertical Aerial Speed
            '--------------------------------------------------------------------------

            If Not ActionRunner.kin(Me, ActionRunner.kia) AndAlso Not hadTimer Then
                ' A fresh start with no timer zeroes all vertical speed state and begins landing
                ' at step 1.
                ScriptBinder.kpv(Me, ScriptBinder.kpq)
                ClimbRate = 0
                DescentRate = 0
                HeightAboveGround = 0
                LandingStep = 1
                MaxSpeed = 0
            Else
                ' Z is zeroed before the position is handed to VectorDistance2.jqe, so the height
                ' is taken separately from the Target on the next line.
                position.Z = 0.0F
                If Not ActionRunner.kin(Me, ActionRunner.kia) AndAlso s Then
                    ClimbRate = VectorDistance2.jqe(position, VectorDistance2.jqd)
                    HeightAboveGround = PositionReader.iib(Target, PositionReader.ihv).Z
                End If
                DescentRate = 0
                LandingStep = 1
            End If

            If PedQuery.jpn(Target, PedQuery.jou) Then ControlUtil.kmv(Me, ControlUtil.kmu)

        End Sub


        Friend Sub ProcessTimedChecks()

            Dim isDue As Boolean
            Dim now As Date
            Dim elapsed As TimeSpan

            ' isDue compares the time against NextCheckTime and selects kpr below 100, otherwise
            ' kps.
            now = ClockHelper.iat(ClockHelper.ias)
            elapsed = TimeMath.iav(now, NextCheckTime, TimeMath.iau)
            isDue = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 100

            If isDue Then
                ScriptBinder.kpv(Me, ScriptBinder.kpr)
            Else
                ScriptBinder.kpv(Me, ScriptBinder.kps)
            End If

            ' Each flag is True while its timestamp is within 200 of now, using the same TimeMath
            ' and TimeSpanMath measure.
            If Not IsAutoLevel Then

                now = ClockHelper.iat(ClockHelper.ias)
                elapsed = TimeMath.iav(now, LastPitchChangeTime, TimeMath.iau)
                IsFrozen = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200

                now = ClockHelper.iat(ClockHelper.ias)
                elapsed = TimeMath.iav(now, LastRollChangeTime, TimeMath.iau)
                IsAlerted2 = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200

                now = ClockHelper.iat(ClockHelper.ias)
                elapsed = TimeMath.iav(now, LastYawChangeTime, TimeMath.iau)
                CanFlee = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200

                now = ClockHelper.iat(ClockHelper.ias)
                elapsed = TimeMath.iav(now, LastStallCheckTime, TimeMath.iau)
                CanWander = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200

                now = ClockHelper.iat(ClockHelper.ias)
                elapsed = TimeMath.iav(now, LastGearChangeTime, TimeMath.iau)
                IsGearSettled = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200

                now = ClockHelper.iat(ClockHelper.ias)
                elapsed = TimeMath.iav(now, LastAltitudeChangeTime, TimeMath.iau)
                IsAlerted3 = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200

            Else

                ' IsAutoLevel consumes itself, forcing all six flags False for a single pass.
                IsAutoLevel = False
                IsFrozen = False
                IsAlerted2 = False
                CanFlee = False
                CanWander = False
                IsGearSettled = False
                IsAlerted3 = False

            End If

            ' When not paused, the warning is cleared and, if flying, the action is invoked once
            ' before returning.
            If Not IsPaused Then
                HasWarned = False
                If IsActive2 Then ActionInvoker.itl(Me, False, False, ActionInvoker.ith)
                Return
            End If

            ' While paused and flying closer than YawRate, the action is invoked and kpe runs.
            If IsActive2 AndAlso Distance3 < DirectCast(Config, PedSettings).YawRate Then
                ActionInvoker.itl(Me, False, False, ActionInvoker.ith)
                ScriptBinder.kpv(Me, ScriptBinder.kpe)
                Return
            End If

            If HasWarned AndAlso Not ActionRunner.kin(Me, ActionRunner.kia) Then
                ActionInvoker.itl(Me, False, False, ActionInvoker.ith)
                If IsActive2 Then HasWarned = False
            End If

            ' Data is cast with DirectCast, so it must be a GrabController here or the cast throws
            ' InvalidCastException.
            If Not ActionCheck.jev(Data, ActionCheck.jeu) Then
                If IsAlerted2 OrElse IsFrozen OrElse CanFlee OrElse CanWander OrElse
                   MaxSpeed > 10 OrElse ConditionChecker2.kqq(Me, ConditionChecker2.kpy) Then
                    DirectCast(Data, Grabbing.GrabController).IsEnabled = True
                End If
            End If

            ' Forced Flight Mode
            '--------------------------------------------------------------------------

            If ForcedState = TForcedFlightState.fast Then
                ScriptBinder.kpv(Me, ScriptBinder.kph)
                IsBlended = True
            ElseIf ForcedState = TForcedFlightState.hyper Then
                ' Hyper mode sets two attempts and restarts BeginTime on each pass while it stays
                ' selected.
                Attempts = 2
                BeginTime = ClockHelper.iat(ClockHelper.ias)
                IsBlended = True
            End If

            If IsActive2 Then

                ' Deadline is refreshed on every flying pass, before the 200 throttle on
                ' LastCheckTime can return.
                Deadline = ClockHelper.iat(ClockHelper.ias)

                now = ClockHelper.iat(ClockHelper.ias)
                elapsed = TimeMath.iav(now, LastCheckTime, TimeMath.iau)
                If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200 Then Return

                ' The kpt and kpu steps are skipped while a forced state is in effect.
                If ForcedState <> TForcedFlightState.fast AndAlso
                   ForcedState <> TForcedFlightState.hyper Then
                    ScriptBinder.kpv(Me, ScriptBinder.kpt)
                    ScriptBinder.kpv(Me, ScriptBinder.kpu)
                End If

            Else

                ' When not flying, the target's current position is stored in TargetPosition2 on
                ' each pass.
                TargetPosition2 = PositionReader.iib(Target, PositionReader.ihv)

            End If

        End Sub


    End Class


End Class
End Namespace
