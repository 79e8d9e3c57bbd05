''' <summary>Calls of the form (Single) As String: Conversions.ToString(Single).</summary>
Friend NotInheritable Class FloatText
    ''' <summary>
    ''' Conversions.ToString formats with the current culture, so 1.5 can come out as "1,5" where a
    ''' comma is the decimal separator.
    ''' </summary>
    Friend Shared jvw As Func(Of Single, String) = Function(v As Single) Microsoft.VisualBasic.CompilerServices.Conversions.ToString(v)
    Friend Shared FormatSlot As Func(Of Single, String) = jvw

    ''' <summary>
    ''' Format and jvx both return the slot's text.
    ''' </summary>
    Friend Shared Function Format(v As Single, slot As Func(Of Single, String)) As String
        Return slot(v)
    End Function

    Friend Shared Function jvx(v As Single, slot As Func(Of Single, String)) As String
        Return slot(v)
    End Function
End Class
