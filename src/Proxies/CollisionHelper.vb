''' <summary>Calls of the form (Entity, Entity, Integer): Game.Animation.NoCollisionFor.</summary>
Friend NotInheritable Class CollisionHelper
    Friend Shared SetSlot As Action(Of GTA.Entity, GTA.Entity, Integer) = AddressOf Game.Animation.NoCollisionFor

    Friend Shared Sub Invoke(a As GTA.Entity, b As GTA.Entity, ms As Integer, slot As Action(Of GTA.Entity, GTA.Entity, Integer))
        slot(a, b, ms)
    End Sub
End Class
