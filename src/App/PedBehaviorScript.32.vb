' Runs one update step of a per-ped state machine, taking the first branch that applies and then
' returning. The parameter o acts as a forcing flag: it clears autopilot, skips the close-range
' check, and marks a start as cancelled and back-dated. Pause, pending attempts, close range,
' autopilot, the enabled flag and a 500 ms throttle are checked in that order before any start or
' restart. IsLowAltitude is a separate check on Offset2.
Imports GTA
Imports GTA.Native
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class PedContext

        Public Sub RunStateMachine(o As Boolean)

            Dim drov = Not IsPaused

            ' While not paused, only the update delegate runs, so every later branch needs
            ' IsPaused to be true.
            If drov Then
                ScriptBinder.Invoke(Me, ScriptBinder.UpdateDelegate)
                Exit Sub
            End If

            Dim hasAttempts = Attempts > 0

            ' Any positive Attempts only restamps BeginTime and stops here, so nothing below runs
            ' until Attempts drops to zero or less.
            If hasAttempts Then
                BeginTime = ClockHelper.Read(ClockHelper.Source)
                Exit Sub
            End If

            ' A forced call never takes this branch; otherwise Distance3 must be strictly below
            ' the YawRate setting, so equal values fall through.
            Dim isClose = Not o AndAlso Distance3 < DirectCast(Config, PedSettings).YawRate

            If isClose Then
                ScriptBinder.Invoke(Me, ScriptBinder.CloseRangeDelegate)
                Exit Sub
            End If

            Dim isReady = ConditionChecker2.Check(Me, ConditionChecker2.ReadyDelegate)

            ' Distance4 grows even on calls that exit early below, and the start branch overwrites
            ' it.
            If isReady Then Distance4 += 1

            Dim wasAutopilot = IsAutopilot

            ' With autopilot on, only a forced call continues, and it turns autopilot off.
            If wasAutopilot Then
                Dim forced = o
                If forced Then
                    IsAutopilot = False
                Else
                    Exit Sub
                End If
            End If

            Dim enabled = IsEnabled

            If enabled Then Exit Sub

            Dim current = ClockHelper.Read(ClockHelper.Source)
            Dim elapsed = TimeMath.Subtract(current, LastUpdate2, TimeMath.SubtractDelegate)
            ' A call less than 500 ms after LastUpdate2 stops here: 499 ms exits, 500 ms proceeds.
            Dim tooSoon = TimeSpanMath.GetMilliseconds(elapsed, TimeSpanMath.MillisecondsDelegate) < 500

            If tooSoon Then Exit Sub

            Dim isBusy = ActionRunner.Run(Me, ActionRunner.BusyDelegate) AndAlso Not IsEngineStalled

            If isBusy Then Exit Sub

            ' The start branch sets IsEngineStalled, so later calls skip it until that flag is
            ' cleared elsewhere.
            Dim isFirstPhase = Not IsEngineStalled AndAlso Phase = 0

            If isFirstPhase Then

                Dim notStalled = Not IsEngineStalled
                If notStalled Then LastCheck = ClockHelper.Read(ClockHelper.Source)

                IsGrounded2 = True
                IsEngineStalled = True
                IsBlocked = False
                IsDescending = False
                IsCancelled = o
                IsBlocking = False
                IsArmed3 = False
                ' IsEngaged reads IsCancelled from just above, so a forced start is never engaged,
                ' and IsAlerted reads Level before it is reset to 1.
                IsEngaged = IsActive2 AndAlso Not IsCancelled
                IsAlerted = IsEngaged AndAlso Level > 0

                Dim position = PositionReader.Read(Target, PositionReader.PositionDelegate)
                Distance4 = VectorDistance2.Measure(position, VectorDistance2.LengthDelegate)

                IsFlagged = Not o
                Level = 1
                ScriptBinder.Invoke(Me, ScriptBinder.StartDelegate)

                Dim startNow = Not o

                If startNow Then
                    StartTime3 = ClockHelper.Read(ClockHelper.Source)
                Else
                    Dim started = ClockHelper.Read(ClockHelper.Source)
                    ' TimeSpan(0, 0, 0, 200) is days, hours, minutes, seconds, so a forced start
                    ' is stamped 200 seconds (3 min 20 s) before now.
                    StartTime3 = TimerFactory.Run(started, New TimeSpan(0, 0, 0, 200), TimerFactory.SubtractDelegate)
                End If

                ReferenceTime2 = ClockHelper.Read(ClockHelper.Source)
                Exit Sub

            End If

            ' Level 4 with IsActive2 and no forcing restarts at level 1 with fresh timestamps,
            ' leaving IsEngineStalled set.
            Dim shouldRestart = Level = 4 AndAlso IsActive2 AndAlso Not o

            If shouldRestart Then
                Level = 1
                IsEngaged = True
                IsAlerted = True
                IsCombatActive = False
                StartTime3 = ClockHelper.Read(ClockHelper.Source)
                ReferenceTime2 = ClockHelper.Read(ClockHelper.Source)
            End If

        End Sub

        Public Function IsLowAltitude() As Boolean
            ' Outside preview mode this is always False; otherwise it is True when Offset2.Z is
            ' strictly below BounceScale.
            Return If(IsPreviewing, Offset2.Z < BounceScale, False)
        End Function

    End Class

End Class
End Namespace
