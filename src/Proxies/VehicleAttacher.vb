''' <summary>Calls of the form (dv, Entity, Ped, Boolean, Boolean, Object): an impact is registered.</summary>
Friend NotInheritable Class VehicleAttacher
    Friend Shared DefaultTarget As Action(Of Object, GTA.Entity, GTA.Ped, Boolean, Boolean, Object) = Sub(r, e, o, c, x, i) DirectCast(r, Game.Animation.dv).Register(e, o, c, x, i)

    Friend Shared Sub Attach(registry As Object, e As GTA.Entity, owner As GTA.Ped, carried As Boolean, explode As Boolean, onImpact As Object, slot As Action(Of Object, GTA.Entity, GTA.Ped, Boolean, Boolean, Object))
        slot(registry, e, owner, carried, explode, onImpact)
    End Sub
End Class
