''' <summary>Calls of the form (List(Of Prop), Integer) As Boolean: whether the list holds a prop with that handle.</summary>
Friend NotInheritable Class PropListOps
    Friend Shared kgu As Func(Of List(Of GTA.Prop), Integer, Boolean) = Function(l, h) l.Exists(Function(p) p.Handle = h)

    Friend Shared Function kgv(props As List(Of GTA.Prop), handle As Integer, slot As Func(Of List(Of GTA.Prop), Integer, Boolean)) As Boolean
        Return slot(props, handle)
    End Function
End Class
