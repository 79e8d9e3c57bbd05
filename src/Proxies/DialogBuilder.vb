''' <summary>Calls of the form (String, String, String, String) As String.</summary>
Friend NotInheritable Class DialogBuilder
    ''' <summary>
    ''' Binds the four-string String.Concat overload; a Nothing argument is treated as empty, so the
    ''' result is never Nothing.
    ''' </summary>
    Friend Shared jsr As Func(Of String, String, String, String, String) = AddressOf String.Concat
    Friend Shared ConcatHandle As Func(Of String, String, String, String, String) = jsr

    ''' <summary>
    ''' jss and Concat are identical: both return slot(a, b, c, d).
    ''' </summary>
    Friend Shared Function jss(a As String, b As String, c As String, d As String, slot As Func(Of String, String, String, String, String)) As String
        Return slot(a, b, c, d)
    End Function

    Friend Shared Function Concat(a As String, b As String, c As String, d As String, slot As Func(Of String, String, String, String, String)) As String
        Return slot(a, b, c, d)
    End Function
End Class
