' Stand-in for DirectShowLib's FilterGraph (the CLSID_FilterGraph coclass): a graph with no real
' decoding. RenderFile opens a file and takes its duration (from the header of a RIFF/WAVE file,
' otherwise estimated at 128 kbit/s from the file's length); while running, the position moves with
' the clock at the current rate and stops at the end. Volume, balance and rate are kept as set.
Imports System.Diagnostics
Imports System.IO

Namespace DirectShowLib

    Public Class FilterGraph
        Implements IGraphBuilder, IMediaControl, IBasicAudio, IMediaSeeking, IMediaPosition

        Private Const S_OK As Integer = 0
        Private Const E_INVALIDARG As Integer = &H80070057
        Private Const E_FILE_NOT_FOUND As Integer = &H80070002
        Private Const VFW_E_NOT_CONNECTED As Integer = &H80040209
        Private Const EstimatedBytesPerSecond As Double = 16000.0

        Private ReadOnly _clock As Stopwatch = Stopwatch.StartNew()
        Private _file As String
        Private _duration As Double
        Private _basePosition As Double
        Private _runStartedAt As Double
        Private _running As Boolean
        Private _rate As Double = 1.0
        Private _volume As Integer = 0
        Private _balance As Integer = 0

        Public Function RenderFile(lpcwstrFile As String, lpcwstrPlayList As String) As Integer Implements IGraphBuilder.RenderFile
            ' This stub accepts any existing file, whatever its content. DirectShow's RenderFile
            ' instead fails when it cannot build a graph for the file's format.
            If String.IsNullOrEmpty(lpcwstrFile) OrElse Not File.Exists(lpcwstrFile) Then
                Return E_FILE_NOT_FOUND
            End If
            _file = lpcwstrFile
            _duration = ReadDuration(lpcwstrFile)
            _basePosition = 0
            _running = False
            Return S_OK
        End Function

        Private Shared Function ReadDuration(path As String) As Double
            Dim length As Long = New FileInfo(path).Length
            Try
                Using reader As New BinaryReader(File.OpenRead(path))
                    If length >= 12 AndAlso New String(reader.ReadChars(4)) = "RIFF" Then
                        reader.ReadInt32()
                        If New String(reader.ReadChars(4)) = "WAVE" Then
                            Dim byteRate As Integer = 0
                            Do While reader.BaseStream.Position + 8 <= length
                                Dim id As String = New String(reader.ReadChars(4))
                                Dim size As Integer = reader.ReadInt32()
                                If id = "fmt " Then
                                    reader.ReadInt16()
                                    reader.ReadInt16()
                                    reader.ReadInt32()
                                    byteRate = reader.ReadInt32()
                                    reader.BaseStream.Seek(size - 12, SeekOrigin.Current)
                                ElseIf id = "data" Then
                                    If byteRate > 0 Then Return size / byteRate
                                    Exit Do
                                Else
                                    reader.BaseStream.Seek(size + (size And 1), SeekOrigin.Current)
                                End If
                            Loop
                        End If
                    End If
                End Using
            Catch ex As Exception
            End Try
            Return length / EstimatedBytesPerSecond
        End Function

        Private Function Seconds() As Double
            Return _clock.Elapsed.TotalSeconds
        End Function

        Private Function CurrentPosition() As Double
            Dim position As Double = _basePosition
            If _running Then
                position += (Seconds() - _runStartedAt) * _rate
            End If
            Return Math.Max(0, Math.Min(position, _duration))
        End Function

        Private Sub SetPosition(seconds As Double)
            _basePosition = Math.Max(0, Math.Min(seconds, _duration))
            _runStartedAt = Me.Seconds()
        End Sub

        Public Function Run() As Integer Implements IMediaControl.Run
            If _file Is Nothing Then Return VFW_E_NOT_CONNECTED
            If Not _running Then
                _runStartedAt = Seconds()
                _running = True
            End If
            Return S_OK
        End Function

        Public Function Pause() As Integer Implements IMediaControl.Pause
            If _file Is Nothing Then Return VFW_E_NOT_CONNECTED
            _basePosition = CurrentPosition()
            _running = False
            Return S_OK
        End Function

        Public Function [Stop]() As Integer Implements IMediaControl.Stop
            If _file Is Nothing Then Return VFW_E_NOT_CONNECTED
            _basePosition = CurrentPosition()
            _running = False
            Return S_OK
        End Function

        Public Function put_Volume(lVolume As Integer) As Integer Implements IBasicAudio.put_Volume
            If lVolume < -10000 OrElse lVolume > 0 Then Return E_INVALIDARG
            _volume = lVolume
            Return S_OK
        End Function

        Public Function get_Volume(ByRef plVolume As Integer) As Integer Implements IBasicAudio.get_Volume
            plVolume = _volume
            Return S_OK
        End Function

        Public Function put_Balance(lBalance As Integer) As Integer Implements IBasicAudio.put_Balance
            If lBalance < -10000 OrElse lBalance > 10000 Then Return E_INVALIDARG
            _balance = lBalance
            Return S_OK
        End Function

        Public Function SetPositions(pCurrent As DsLong, dwCurrentFlags As AMSeekingSeekingFlags, pStop As DsLong, dwStopFlags As AMSeekingSeekingFlags) As Integer Implements IMediaSeeking.SetPositions
            Dim mode As AMSeekingSeekingFlags = dwCurrentFlags And AMSeekingSeekingFlags.PositioningBitsMask
            ' Only the current position is applied here, and pStop and dwStopFlags are ignored, so
            ' playback always runs to the end. DirectShow also sets the stop position from them.
            If pCurrent Is Nothing OrElse mode = AMSeekingSeekingFlags.NoPositioning Then Return S_OK
            Dim value As Double = pCurrent.ToInt64() / 10000000.0
            If mode = AMSeekingSeekingFlags.AbsolutePositioning Then
                SetPosition(value)
            Else
                SetPosition(CurrentPosition() + value)
            End If
            Return S_OK
        End Function

        Public Function SetRate(dRate As Double) As Integer Implements IMediaSeeking.SetRate
            Return put_Rate(dRate)
        End Function

        Public Function get_Duration(ByRef plength As Double) As Integer Implements IMediaPosition.get_Duration
            plength = _duration
            Return S_OK
        End Function

        Public Function get_CurrentPosition(ByRef pllTime As Double) As Integer Implements IMediaPosition.get_CurrentPosition
            pllTime = CurrentPosition()
            Return S_OK
        End Function

        Public Function get_Rate(ByRef pdRate As Double) As Integer Implements IMediaPosition.get_Rate
            pdRate = _rate
            Return S_OK
        End Function

        Public Function put_Rate(dRate As Double) As Integer Implements IMediaPosition.put_Rate
            If dRate <= 0 Then Return E_INVALIDARG
            ' The position reached so far is kept; only what follows moves at the new rate.
            _basePosition = CurrentPosition()
            _runStartedAt = Seconds()
            _rate = dRate
            Return S_OK
        End Function

    End Class

End Namespace
