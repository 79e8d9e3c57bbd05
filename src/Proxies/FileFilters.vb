''' <summary>Calls of the form (String, String, String) As String.</summary>
Friend NotInheritable Class FileFilters
    Friend Shared iqj As Func(Of String, String, String, String) = Function(a, b, c) a.Replace(b, c)

    Friend Shared Function iqk(a As String, b As String, c As String, slot As Func(Of String, String, String, String)) As String
        Return slot(a, b, c)
    End Function
End Class
