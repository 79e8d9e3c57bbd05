' Plays a media file through a DirectShow filter graph. BuildGraph must run first: it renders
' _filePath and stores the control, audio, seeking and position interfaces that every other member
' calls through. OpenFile stamps _startTime and may rewind before running the graph.
' WaitForPosition is polled to decide whether playback has ended, and it keeps _lastPosition and
' _retryCount between calls. Most calls swallow errors and return defaults, while failures to run
' the graph or to read or set the rate raise PlaybackFailed.
Imports System.Runtime.InteropServices
Imports NIBSHDotNet
Imports DirectShowLib

Namespace PedTracking
Partial Public Class PedSystem

    ''' <summary>
    ''' Holds the graph object that BuildGraph created; the four interface fields are casts of it.
    ''' </summary>
    Private _pendingOwner As Object
    Public ActiveTarget As IMediaControl
    Public LastTarget As IBasicAudio
    Private _cachedTarget As IMediaSeeking
    Public CurrentTarget As IMediaPosition
    Public _filePath As String

    Private Event PlaybackFailed As PlaybackCommand
    Public _isReady As Boolean
    Private _resolution As Integer
    Private _lastPosition As Double
    ''' <summary>
    ''' Counts consecutive polls in which WaitForPosition saw an unchanged position; OpenFile and
    ''' SeekTo reset it.
    ''' </summary>
    Private _retryCount As Short
    Private _startTime As DateTime

    Public Sub SetRate(Optional rate As Double = 1)
        _cachedTarget.SetRate(rate)
    End Sub

    Public Sub OpenFile(restart As Boolean, Optional minimumPosition As Double = 0, Optional timeout As Double = 0)
        _retryCount = 0
        _isReady = False
        Dim hr As Integer = 0
        ' VB's String equality treats Nothing and an empty string alike, so either path leaves the
        ' graph untouched.
        If _filePath = Nothing Then
            Exit Sub
        End If
        ' Stamped before the rewind check, so a nonzero timeout in WaitForPosition is measured
        ' from this call.
        _startTime = DateTime.Now
        Try
            If restart OrElse WaitForPosition(minimumPosition, timeout) Then
                SeekTo(0)
            End If
            hr = ActiveTarget.Run()
            DsError.ThrowExceptionForHR(hr)
        Catch ex As Exception
            RaiseEvent PlaybackFailed()
        End Try
    End Sub

    Public Sub SeekTo(position As Double)
        Try
            _retryCount = 0
            ' The same value is passed as both the current and the stop position, in the seeking
            ' interface's current time format.
            _cachedTarget.SetPositions(CLng(position), AMSeekingSeekingFlags.AbsolutePositioning, CLng(position), AMSeekingSeekingFlags.NoFlush)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub [Stop]()
        _isReady = True
        Try
            If ActiveTarget IsNot Nothing Then
                ActiveTarget.Stop()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Pause()
        _isReady = True
        Try
            If ActiveTarget IsNot Nothing Then
                ActiveTarget.Pause()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Function GetDuration() As Double
        Dim duration As Double = 0
        Try
            CurrentTarget.get_Duration(duration)
        Catch ex As Exception
        End Try
        Return duration
    End Function

    Public Function GetCurrentPosition() As Double
        Dim position As Double = 0
        Try
            CurrentTarget.get_CurrentPosition(position)
        Catch ex As Exception
        End Try
        Return position
    End Function

    Public Sub SetBalance(value As Double)
        Try
            LastTarget.put_Balance(CInt(value * _resolution))
        Catch ex As Exception
        End Try
    End Sub

    Public Sub SetVolume(value As Double)
        Try
            ' A write is skipped when the value is within 0.0001 of what GetVolume reads back.
            If Math.Abs(GetVolume() - value) > 0.0001 Then
                ' Maps 0..1 onto -_resolution..0, so with a resolution of 10000, 0.5 becomes -5000
                ' and 1 becomes 0.
                LastTarget.put_Volume(CInt(value * _resolution - _resolution))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Function GetVolume() As Double
        Dim volume As Integer = 0
        Try
            LastTarget.get_Volume(volume)
        Catch ex As Exception
        End Try
        ' Inverse of SetVolume: -5000 gives 1 + (-5000/10000) = 0.5. A failed read leaves 0 and so
        ' reports 1.
        Return 1 + volume / _resolution
    End Function

    Public Function WaitForPosition(minimumPosition As Double, Optional timeout As Double = 0) As Boolean
        Try
            If timeout > 0 Then
                ' With a timeout, position is ignored and the result is only whether that many
                ' milliseconds have passed since _startTime.
                Return DateTime.Now.Subtract(_startTime).TotalMilliseconds > timeout
            End If
            If CurrentTarget Is Nothing Then
                Return True
            End If
            Dim duration As Double = 0
            Dim position As Double = 0
            Dim hrDuration As Integer = CurrentTarget.get_Duration(duration)
            Dim hrPosition As Integer = CurrentTarget.get_CurrentPosition(position)
            ' The HRESULTs are not checked, so failed reads leave both values at 0 and count as
            ' finished.
            Dim finished As Boolean = position >= duration
            If Not finished Then
                finished = _lastPosition = position
                If finished Then
                    _retryCount += 1S
                    ' A stall is confirmed only on the tenth equal poll in a row. Polls one to
                    ' nine return False, and the tenth returns True and resets the count.
                    If _retryCount < 10 Then
                        finished = False
                    Else
                        _retryCount = 0
                    End If
                Else
                    _retryCount = 0
                End If
            End If
            If finished Then
                ' Position is in seconds, so the previous poll's position is scaled to
                ' milliseconds. For example, 3.2 s gives 3200, which is below a minimum of 5000,
                ' so the result is not finished.
                If minimumPosition > 0 AndAlso _lastPosition * 1000 < minimumPosition Then
                    finished = False
                End If
            End If
            ' Updated after the check, so the minimum test above always uses the previous poll's
            ' position.
            _lastPosition = position
            Return finished
        Catch ex As Exception
            Return True
        End Try
    End Function

    Public Function GetRate() As Double
        Try
            Dim rate As Double = 1
            Dim hr As Integer = CurrentTarget.get_Rate(rate)
            DsError.ThrowExceptionForHR(hr)
            GetRate = rate
        Catch ex As Exception
            RaiseEvent PlaybackFailed()
            ' Callers get a normal rate of 1 when the read fails.
            GetRate = 1
        End Try
    End Function

    Public Sub SetFrameRate(rate As Double)
        Try
            Dim hr As Integer = CurrentTarget.put_Rate(rate)
            DsError.ThrowExceptionForHR(hr)
        Catch ex As Exception
            RaiseEvent PlaybackFailed()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the playback graph for _filePath and takes its control, audio, seeking and position
    ''' interfaces; volumes are scaled by _resolution (10000, DirectShow's -10000..0 range). Reached
    ''' through ExecuteDeferred, which turns a failure (no such file) into CommandHead.
    ''' </summary>
    Friend Sub BuildGraph()
        Dim graph As New FilterGraph()
        DsError.ThrowExceptionForHR(CType(graph, IGraphBuilder).RenderFile(_filePath, Nothing))
        _pendingOwner = graph
        ActiveTarget = CType(graph, IMediaControl)
        LastTarget = CType(graph, IBasicAudio)
        _cachedTarget = CType(graph, IMediaSeeking)
        CurrentTarget = CType(graph, IMediaPosition)
        _resolution = 10000
    End Sub

End Class
End Namespace
