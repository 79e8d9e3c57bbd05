''' <summary>Calls of the form (List(Of Integer), Integer) As Boolean: List(Of Integer).Contains.</summary>
Friend NotInheritable Class zb
    Friend Shared kra As Func(Of List(Of Integer), Integer, Boolean) = Function(list As List(Of Integer), value As Integer) list.Contains(value)

    Friend Shared Function krb(list As List(Of Integer), value As Integer, slot As Func(Of List(Of Integer), Integer, Boolean)) As Boolean
        Return slot(list, value)
    End Function
End Class
