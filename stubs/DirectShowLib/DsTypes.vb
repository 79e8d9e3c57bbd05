' Stand-in for DirectShowLib's helper types DsLong (a boxed 64-bit reference time) and DsError
' (HRESULT to exception).
Imports System.Runtime.InteropServices

Namespace DirectShowLib

    ''' <summary>A 64-bit value passed by reference to seeking calls; a Long converts to it.</summary>
    Public Class DsLong
        Private ReadOnly _value As Long

        Public Sub New(value As Long)
            _value = value
        End Sub

        Public Function ToInt64() As Long
            Return _value
        End Function

        Public Shared Widening Operator CType(value As Long) As DsLong
            Return New DsLong(value)
        End Operator
    End Class

    Public NotInheritable Class DsError
        Private Sub New()
        End Sub

        ''' <summary>Throws a COMException carrying hr when hr is a failure (negative); does nothing otherwise.</summary>
        Public Shared Sub ThrowExceptionForHR(hr As Integer)
            If hr < 0 Then
                Throw New COMException("DirectShow call failed with HRESULT 0x" & hr.ToString("X8"), hr)
            End If
        End Sub
    End Class

End Namespace
