''' <summary>Calls of the form (Entity, Entity, Integer): Game.Animation.NoCollisionFor (as CollisionHelper). EntityPairing is another name for this class.</summary>
Friend NotInheritable Class EntityDetacher
    Friend Shared Target As Action(Of GTA.Entity, GTA.Entity, Integer) = AddressOf Global.Game.Animation.NoCollisionFor
    Friend Shared Key As Action(Of GTA.Entity, GTA.Entity, Integer) = Target

    Friend Shared Sub Apply(a As GTA.Entity, b As GTA.Entity, ms As Integer, slot As Action(Of GTA.Entity, GTA.Entity, Integer))
        slot(a, b, ms)
    End Sub

    Friend Shared Sub Bind(a As GTA.Entity, b As GTA.Entity, ms As Integer, slot As Action(Of GTA.Entity, GTA.Entity, Integer))
        slot(a, b, ms)
    End Sub
End Class
