''' <summary>Calls of the form (Vector3, TExplosionType, Double, Double, Boolean, Boolean, Entity): an explosion at a point.</summary>
Friend NotInheritable Class ExplosionCreator
    Friend Shared Creation As Action(Of GTA.Math.Vector3, Game.Animation.TExplosionType, Double, Double, Boolean, Boolean, GTA.Entity) = AddressOf Game.Animation.AddExplosion

    Friend Shared Sub Create(position As GTA.Math.Vector3, type As Game.Animation.TExplosionType, radius As Double, shake As Double, audible As Boolean, invisible As Boolean, owner As GTA.Entity, slot As Action(Of GTA.Math.Vector3, Game.Animation.TExplosionType, Double, Double, Boolean, Boolean, GTA.Entity))
        slot(position, type, radius, shake, audible, invisible, owner)
    End Sub
End Class
