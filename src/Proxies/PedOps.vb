''' <summary>Calls of the form (Entity, Vector3) As Boolean.</summary>
Friend NotInheritable Class PedOps
    ''' <summary>
    ''' Binds IsMovingForward and returns its Boolean unchanged for an entity and a Vector3.
    ''' </summary>
    Friend Shared kov As Func(Of GTA.Entity, GTA.Math.Vector3, Boolean) = AddressOf Game.Animation.IsMovingForward
    Friend Shared Check As Func(Of GTA.Entity, GTA.Math.Vector3, Boolean) = kov

    ''' <summary>
    ''' kow and Invoke both forward to the slot argument. Check is the same instance as kov.
    ''' </summary>
    Friend Shared Function kow(e As GTA.Entity, offset As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, Boolean)) As Boolean
        Return slot(e, offset)
    End Function

    Friend Shared Function Invoke(e As GTA.Entity, offset As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, Boolean)) As Boolean
        Return slot(e, offset)
    End Function
End Class
