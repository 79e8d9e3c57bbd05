' Stand-in for DirectShowLib's interfaces IGraphBuilder, IMediaControl, IBasicAudio, IMediaSeeking and
' IMediaPosition (DirectShow's COM interfaces), with only the members the mod and its graph use.
' Each call returns an HRESULT as DirectShow does: 0 (S_OK) on success, a negative value on failure.
Namespace DirectShowLib

    ''' <summary>Builds a graph: RenderFile opens a media file for playback.</summary>
    Public Interface IGraphBuilder
        Function RenderFile(lpcwstrFile As String, lpcwstrPlayList As String) As Integer
    End Interface

    ''' <summary>Runs, pauses and stops the graph.</summary>
    Public Interface IMediaControl
        Function Run() As Integer
        Function Pause() As Integer
        Function [Stop]() As Integer
    End Interface

    ''' <summary>Volume in hundredths of a decibel (-10000 silent .. 0 full) and balance (-10000 left .. 10000 right).</summary>
    Public Interface IBasicAudio
        Function put_Volume(lVolume As Integer) As Integer
        Function get_Volume(ByRef plVolume As Integer) As Integer
        Function put_Balance(lBalance As Integer) As Integer
    End Interface

    ''' <summary>Seeking in reference time (units of 100 ns) and the playback rate.</summary>
    Public Interface IMediaSeeking
        Function SetPositions(pCurrent As DsLong, dwCurrentFlags As AMSeekingSeekingFlags, pStop As DsLong, dwStopFlags As AMSeekingSeekingFlags) As Integer
        Function SetRate(dRate As Double) As Integer
    End Interface

    ''' <summary>Duration, position (in seconds) and rate of the graph.</summary>
    Public Interface IMediaPosition
        Function get_Duration(ByRef plength As Double) As Integer
        Function get_CurrentPosition(ByRef pllTime As Double) As Integer
        Function get_Rate(ByRef pdRate As Double) As Integer
        Function put_Rate(dRate As Double) As Integer
    End Interface

    ''' <summary>AM_SEEKING_SEEKING_FLAGS, with DirectShow's values.</summary>
    <Flags>
    Public Enum AMSeekingSeekingFlags
        NoPositioning = 0
        AbsolutePositioning = 1
        RelativePositioning = 2
        IncrementalPositioning = 3
        PositioningBitsMask = 3
        SeekToKeyFrame = 4
        ReturnTime = 8
        Segment = 16
        NoFlush = 32
    End Enum

End Namespace
