''' <summary>Calls of the form (List(Of Entity), Integer) As Boolean: whether the list holds an entity with that handle.</summary>
Friend NotInheritable Class EntityListQuery
    Friend Shared jor As Func(Of List(Of GTA.Entity), Integer, Boolean) = Function(list As List(Of GTA.Entity), handle As Integer) list.Exists(Function(e) e IsNot Nothing AndAlso e.Handle = handle)

    Friend Shared Function jos(list As List(Of GTA.Entity), handle As Integer, slot As Func(Of List(Of GTA.Entity), Integer, Boolean)) As Boolean
        Return slot(list, handle)
    End Function
End Class
