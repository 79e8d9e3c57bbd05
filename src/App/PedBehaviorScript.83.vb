' Defines two nested state classes for a ped context, both driven by the shared Level counter from
' StateBase. ActiveState issues a fixed run of speech calls on its ped, and its Halt resets Level
' and notifies helpers about the context and itself. FollowTask starts at Level 1 through Restart
' when the target passes a check. Its queries read Level thresholds: above 0 is busy, above 1 is
' running, and above 4 enables a timing check against Priority.
Imports GTA
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class PedContext

        Partial Friend Class ActiveState
            Inherits StateBase

            Friend Sub RunFleeSequence()
                ' The six calls go to the same ped in this order, each with two text table
                ' lookups, the value 1.5 and the same SpeechHelper argument.
                SpeechHelper.izt(DirectCast(_ped, Ped), TextTable.iaj(14876, TextTable.iag), TextTable.iaj(96638, TextTable.iag), 1.5, SpeechHelper.izs)
                SpeechHelper.izt(DirectCast(_ped, Ped), TextTable.iaj(13334, TextTable.iag), TextTable.iaj(97244, TextTable.iag), 1.5, SpeechHelper.izs)
                SpeechHelper.izt(DirectCast(_ped, Ped), TextTable.iaj(13334, TextTable.iag), TextTable.iaj(97310, TextTable.iag), 1.5, SpeechHelper.izs)
                SpeechHelper.izt(DirectCast(_ped, Ped), TextTable.iaj(14464, TextTable.iag), TextTable.iaj(52344, TextTable.iag), 1.5, SpeechHelper.izs)
                SpeechHelper.izt(DirectCast(_ped, Ped), TextTable.iaj(13916, TextTable.iag), TextTable.iaj(97372, TextTable.iag), 1.5, SpeechHelper.izs)
                SpeechHelper.izt(DirectCast(_ped, Ped), TextTable.iaj(14284, TextTable.iag), TextTable.iaj(53536, TextTable.iag), 1.5, SpeechHelper.izs)
            End Sub

            Public Overrides Sub Halt(value As Boolean)
                Holder30.lta(Me, value, Holder30.Holder30Slot02)
                ' The reset work runs only when Level was above zero, so a Halt on an already
                ' stopped state makes only the first helper call.
                Dim wasRunning As Boolean = Level > 0
                If wasRunning Then
                    Level = 0
                    Holder12.lqh(Context, Holder12.Holder12Slot07)
                    ' The context-level call is skipped while the context still reports IsActive2.
                    If Not DirectCast(Context, PedContext).IsActive2 Then
                        Holder27.lsf(Context, Holder27.Holder27Slot01)
                    End If
                    Holder27.lsf(Me, Holder27.Holder27Slot12)
                End If
            End Sub

        End Class

        Partial Public Class FollowTask
            Inherits StateBase

            Private _lastHitTime As DateTime
            Private _pendingTarget As Object
            Public StepIndex As Integer
            Public WaitSeconds As Double
            Private _lastSwingTime As DateTime

            Public Sub New(owner As PedContext, Optional priority As Integer = -1)
                MyBase.New(owner, priority)
                Diagnostics2.iad(Diagnostics2.hzj)
                Diagnostics2.iad(Diagnostics2.hzk)
                StepIndex = 0
                WaitSeconds = 1.0
            End Sub

            Public Overrides Sub Restart(target As Entity, Optional position As Vector3 = Nothing)
                ' Restart does nothing unless Level is 0 and the target passes the check, so a
                ' repeated Restart does not reset the held entity or the recorded time.
                If Level = 0 AndAlso EntityChecker.iio(target, EntityChecker.iie) Then
                    Level = 1
                    IsFleeing = False
                    IsInterrupted = False
                    HeldEntity = target
                    Offset = New Vector3()
                    _lastHitTime = ClockHelper.iat(ClockHelper.ias)
                End If
            End Sub

            Public Function IsBusy() As Boolean
                Return Level > 0
            End Function

            Public Overrides Function IsOverdue() As Boolean
                Dim isDue As Boolean
                ' Example: with Priority 3, a converted elapsed value of 5 makes the state overdue
                ' and 2 does not, and Levels of 4 or below are never overdue.
                If Level > 4 Then
                    Dim currentTime As DateTime = ClockHelper.iat(ClockHelper.ias)
                    Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _lastSwingTime, TimeMath.iau)
                    isDue = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > Priority
                Else
                    isDue = False
                End If
                If isDue Then
                    Return True
                End If
                Return False
            End Function

            ''' <summary>
            ''' Right after Restart, Level 1 counts as busy but not yet running.
            ''' </summary>
            Public Overrides Function IsRunning() As Boolean
                Return Level > 1
            End Function

        End Class

    End Class

End Class
End Namespace
