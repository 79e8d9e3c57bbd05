' Part of the stand-in for the game's script host API (v2): GTA.Script. As in the real host, each
' script runs on its own thread; Wait hands the frame back to the host until the time has passed.
Imports System.Collections.Generic
Imports System.Threading
Imports System.Windows.Forms

Namespace GTA
    Public MustInherit Class Script
        Public Event Tick As EventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event KeyUp As KeyEventHandler
        Public Event Aborted As EventHandler

        Public Property Interval As Integer

        <ThreadStatic> Private Shared _current As Script
        Private _thread As Thread
        Private ReadOnly _resume As New SemaphoreSlim(0)
        Private ReadOnly _yielded As New SemaphoreSlim(0)
        Private ReadOnly _keys As New Queue(Of KeyValuePair(Of Boolean, KeyEventArgs))
        Private _tickDue As Boolean
        Private _nextTick As Integer = Integer.MinValue
        Private _inWait As Boolean
        Private _waitUntil As Integer
        Private _aborted As Boolean

        Private Class AbortSignal
            Inherits Exception
        End Class

        Public Sub New()
            SyncLock StandIn.Lock
                StandIn.Scripts.Add(Me)
            End SyncLock
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return [GetType]().FullName
            End Get
        End Property

        Public ReadOnly Property IsAborted As Boolean
            Get
                Return _aborted
            End Get
        End Property

        ''' <summary>Pauses the calling script for the given time while the game goes on.</summary>
        Public Shared Sub Wait(ms As Integer)
            Dim s As Script = _current
            If s IsNot Nothing AndAlso s._aborted Then Throw New AbortSignal()
            ' Called off a script thread, this stub blocks nothing and just moves the game clock
            ' forward. The real host throws an InvalidOperationException for a Wait outside a
            ' script's loop.
            If s Is Nothing Then
                StandIn.AdvanceTime(System.Math.Max(ms, 0))
                Return
            End If
            s._waitUntil = StandIn.GameTime + System.Math.Max(ms, 0)
            s._inWait = True
            s._yielded.Release()
            s._resume.Wait()
            s._inWait = False
            If s._aborted Then Throw New AbortSignal()
        End Sub

        Public Shared Sub Yield()
            Wait(0)
        End Sub

        Public Sub Abort()
            If _aborted Then Return
            _aborted = True
            SyncLock StandIn.Lock
                StandIn.Scripts.Remove(Me)
            End SyncLock
            RaiseEvent Aborted(Me, EventArgs.Empty)
            If _thread IsNot Nothing AndAlso Thread.CurrentThread IsNot _thread Then
                ' As the game's host does: the script's thread is aborted (a catch in the script cannot keep it).
                Try
                    _thread.Abort()
                Catch ex As Exception
                End Try
                _resume.Release()
            End If
        End Sub

        ''' <summary>True on the thread of a script that was aborted: what it still does is not shown.</summary>
        Friend Shared ReadOnly Property CurrentAborted As Boolean
            Get
                Return _current IsNot Nothing AndAlso _current._aborted
            End Get
        End Property

        Friend Sub QueueKey(down As Boolean, e As KeyEventArgs)
            SyncLock _keys
                _keys.Enqueue(New KeyValuePair(Of Boolean, KeyEventArgs)(down, e))
            End SyncLock
        End Sub

        ''' <summary>Called by the host each frame: resumes a finished Wait, or delivers keys and the tick.</summary>
        Friend Sub RunFrame()
            If _aborted Then Return
            If _inWait Then
                If StandIn.GameTime < _waitUntil Then Return
            Else
                If StandIn.GameTime >= _nextTick Then
                    _tickDue = True
                    _nextTick = StandIn.GameTime + Interval
                End If
                Dim anyKey As Boolean
                SyncLock _keys
                    anyKey = _keys.Count > 0
                End SyncLock
                If Not _tickDue AndAlso Not anyKey Then Return
            End If
            If _thread Is Nothing Then
                _thread = New Thread(AddressOf Loop_) With {.IsBackground = True, .Name = Name}
                _thread.Start()
            End If
            _resume.Release()
            _yielded.Wait()
        End Sub

        Private Sub Loop_()
            _current = Me
            Do
                _resume.Wait()
                If _aborted Then Exit Do
                Try
                    Do
                        Dim k As KeyValuePair(Of Boolean, KeyEventArgs)
                        SyncLock _keys
                            If _keys.Count = 0 Then Exit Do
                            k = _keys.Dequeue()
                        End SyncLock
                        If k.Key Then RaiseEvent KeyDown(Me, k.Value) Else RaiseEvent KeyUp(Me, k.Value)
                    Loop
                    If _tickDue Then
                        _tickDue = False
                        RaiseEvent Tick(Me, EventArgs.Empty)
                    End If
                Catch ex As AbortSignal
                    Exit Do
                Catch ex As ThreadAbortException
                    Exit Do
                Catch ex As Exception
                    Dim inner As Exception = ex
                    While TypeOf inner Is System.Reflection.TargetInvocationException AndAlso inner.InnerException IsNot Nothing
                        inner = inner.InnerException
                    End While
                    StandIn.LastException = inner
                    Try
                        StandIn.Log("exception", Name & ": " & inner.GetType().Name & ": " & inner.Message & " " & FirstFrame(inner))
                        Abort()
                    Catch
                    End Try
                End Try
                _yielded.Release()
            Loop While Not _aborted
            _yielded.Release()
        End Sub

        Private Shared Function FirstFrame(ex As Exception) As String
            Dim st As String = If(ex.StackTrace, "")
            Dim i As Integer = st.IndexOf(vbLf)
            Return (If(i > 0, st.Substring(0, i), st)).Trim()
        End Function
    End Class
End Namespace
