''' <summary>Calls of the form (String, Integer) As Char.</summary>
Friend NotInheritable Class CharPicker
    Friend Shared jod As Func(Of String, Integer, Char) = Function(a, b) a.Chars(b)

    Friend Shared Function joe(a As String, b As Integer, slot As Func(Of String, Integer, Char)) As Char
        Return slot(a, b)
    End Function
End Class
