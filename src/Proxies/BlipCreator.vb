''' <summary>Calls of the form (Entity) As Blip: Entity.AddBlip.</summary>
Friend NotInheritable Class BlipCreator
    Friend Shared Target01 As Func(Of GTA.Entity, GTA.Blip) = Function(e) e.AddBlip()

    Friend Shared Function Run(e As GTA.Entity, slot As Func(Of GTA.Entity, GTA.Blip)) As GTA.Blip
        Return slot(e)
    End Function
End Class
