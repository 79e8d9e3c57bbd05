' Holds two state classes nested in the ped context. ClimbTask's Halt runs a shared invocation,
' then tears down only when its Level is above zero, and exposes a shared instance through
' IsInactive and GetActive. ActiveState stores its option flags at construction. Restart moves it
' from Level 0 to Level 1 and records a direction and a timestamp. Level then decides what
' IsActive, IsRunning and IsOverdue report.
Imports GTA
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Friend Partial Class PedContext

        Friend Class ClimbTask
            Inherits StateBase

            Private _target As Object
            Private Shared _activeInstance As Object

            ''' <summary>
            ''' The Holder30 call runs on every Halt. The cleanup below resets Level to 0 before
            ''' doing its work, so a second Halt skips it.
            ''' </summary>
            Public Overrides Sub Halt(o As Boolean)
                Dim wasActive As Boolean

                Holder30.InvokeSlot02(Me, o, Holder30.Holder30Slot02)

                ' Any positive Level counts as active. For example, Level 3 triggers the cleanup
                ' and Level 0 does not.
                wasActive = Level > 0
                If wasActive Then
                    Level = 0
                    Holder12.InvokeSlot07(Context, Holder12.Holder12Slot07)
                    Holder27.InvokeSlot01(Context, Holder27.Holder27Slot01)
                    SpeechHelper.Stop(CType(_target, Ped), TextTable.GetText(&H3880, TextTable.TextSlot), TextTable.GetText(&HCC78, TextTable.TextSlot), 1.5, SpeechHelper.StopSlot)
                End If
            End Sub

            ''' <summary>
            ''' Returns True only while the shared instance is Nothing. In that case GetActive
            ''' returns Nothing as well.
            ''' </summary>
            Friend Shared Function IsInactive() As Boolean
                Return _activeInstance Is Nothing
            End Function

            Friend Shared Function GetActive() As ClimbTask
                Return CType(_activeInstance, ClimbTask)
            End Function

            ''' <summary>
            ''' DirectCast requires o to be a PedContext, or an InvalidCastException is thrown.
            ''' </summary>
            Friend Shared Sub ApplyPunch(o As Object, s As TPunchHitSound)
                DirectCast(o, PedContext).PlayHitSound(s)
            End Sub

        End Class

        Partial Friend Class ActiveState
            Inherits StateBase

            Private _lastCheckTime As Date

            Private _ped As Object

            Private _isArmed As Boolean
            Private _isPaused As Boolean
            Private _isLooping As Boolean
            Private _isAggressive As Boolean

            Private _targetPosition As Vector3
            Private _startTime As Date
            Private _lastPosition As Vector3

            Private Shared _activeTask As Object

            ''' <summary>
            ''' The four flags are stored as given, and both vectors start out as zero vectors.
            ''' </summary>
            Public Sub New(context As PedContext, Optional priority As Integer = -1, Optional armed As Boolean = False, Optional paused As Boolean = False, Optional looping As Boolean = False, Optional aggressive As Boolean = False)
                MyBase.New(context, priority)
                Diagnostics2.Check(Diagnostics2.FirstCheck)
                Diagnostics2.Check(Diagnostics2.SecondCheck)
                _isArmed = armed
                _isPaused = paused
                _isLooping = looping
                _isAggressive = aggressive
                _targetPosition = New Vector3()
                _lastPosition = New Vector3()
            End Sub

            Public Overrides Sub Restart(o As Entity, Optional s As Vector3 = Nothing)
                Dim canStart As Boolean

                ' A restart is accepted only from Level 0 and only if EntityChecker accepts the
                ' entity. Otherwise the method returns and leaves every field unchanged.
                If Level = 0 Then
                    canStart = EntityChecker.Check(o, EntityChecker.CheckSlot)
                Else
                    canStart = False
                End If

                If Not canStart Then
                    Return
                End If

                Level = 1
                IsFleeing = False
                IsInterrupted = False
                HeldEntity = o
                Offset = New Vector3()
                ' Stores the normalized difference between the Holder24 result and the ped's
                ' position. The stored value is a direction, not a position.
                _targetPosition = VectorMath.Normalize(VectorOps.Subtract(Holder24.InvokeSlot01(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.GetPosition(_ped, PositionReader.PositionSlot), VectorOps.SubtractSlot), VectorMath.NormalizeSlot)
                ' Records when this restart happened.
                _lastCheckTime = ClockHelper.GetNow(ClockHelper.NowSlot)
            End Sub

            Public Function IsActive() As Boolean
                Dim result As Boolean

                result = Level > 0

                Return result
            End Function

            Public Overrides Function IsOverdue() As Boolean
                Dim result As Boolean, expired As Boolean, now As Date
                Dim elapsed As TimeSpan

                ' Expiry is checked only above Level 12. For example, at Level 13 with 600 ms
                ' elapsed since _startTime and a Priority of 500, the result is True. At Level 12
                ' the result is always False.
                If Level > 12 Then
                    now = ClockHelper.GetNow(ClockHelper.NowSlot)
                    elapsed = TimeMath.Subtract(now, _startTime, TimeMath.SubtractSlot)
                    expired = TimeSpanMath.GetTotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsSlot) > Priority
                Else
                    expired = False
                End If

                If expired Then
                    result = True
                Else
                    result = False
                End If

                Return result
            End Function

            ''' <summary>
            ''' This needs Level above 1, which is stricter than IsActive. Right after Restart sets
            ''' Level to 1, IsActive returns True but IsRunning returns False.
            ''' </summary>
            Public Overrides Function IsRunning() As Boolean
                Dim result As Boolean

                result = Level > 1

                Return result
            End Function

        End Class
    End Class
End Class
End Namespace
