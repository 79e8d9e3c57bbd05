''' <summary>Calls of the form (Ped, Integer): keeping a ped's weapons under a key before a model change and giving them back after it.</summary>
Friend NotInheritable Class PedPlacer
    Friend Shared iup As Action(Of GTA.Ped, Integer) = AddressOf Global.Game.Animation.StorePedWeapons
    Friend Shared iun As Action(Of GTA.Ped, Integer) = iup
    Friend Shared GroundPlacement As Action(Of GTA.Ped, Integer) = iup
    Friend Shared iuq As Action(Of GTA.Ped, Integer) = AddressOf Global.Game.Animation.GivePedWeapons
    Friend Shared iuo As Action(Of GTA.Ped, Integer) = iuq
    Friend Shared AirPlacement As Action(Of GTA.Ped, Integer) = iuq

    Friend Shared Sub Place(p As GTA.Ped, key As Integer, slot As Action(Of GTA.Ped, Integer))
        slot(p, key)
    End Sub

    Friend Shared Sub iur(p As GTA.Ped, key As Integer, slot As Action(Of GTA.Ped, Integer))
        slot(p, key)
    End Sub
End Class
