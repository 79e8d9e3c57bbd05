''' <summary>Calls of the form (List(Of Ped), Integer) As Boolean: whether the list holds a ped with that handle.</summary>
Friend NotInheritable Class ListContainsWith
    Friend Shared ByHandle As Func(Of List(Of GTA.Ped), Integer, Boolean) = Function(list As List(Of GTA.Ped), handle As Integer) list.Exists(Function(p) p IsNot Nothing AndAlso p.Handle = handle)
    Friend Shared ContainsOp As Func(Of List(Of GTA.Ped), Integer, Boolean) = ByHandle
    Friend Shared Handler As Func(Of List(Of GTA.Ped), Integer, Boolean) = ByHandle

    Friend Shared Function Check(list As List(Of GTA.Ped), handle As Integer, slot As Func(Of List(Of GTA.Ped), Integer, Boolean)) As Boolean
        Return slot(list, handle)
    End Function

    Friend Shared Function Contains(list As List(Of GTA.Ped), handle As Integer, slot As Func(Of List(Of GTA.Ped), Integer, Boolean)) As Boolean
        Return slot(list, handle)
    End Function
End Class
