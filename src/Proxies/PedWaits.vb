''' <summary>Calls of the form (Entity, Integer): the ped stands still for the given ms.</summary>
Friend NotInheritable Class PedWaits
    Friend Shared khr As Action(Of GTA.Entity, Integer) = Sub(e As GTA.Entity, ms As Integer) DirectCast(e, GTA.Ped).Task.StandStill(ms)
    Friend Shared khq As Action(Of GTA.Entity, Integer) = khr
    Friend Shared Op As Action(Of GTA.Entity, Integer) = khr

    Friend Shared Sub Run(e As GTA.Entity, ms As Integer, slot As Action(Of GTA.Entity, Integer))
        slot(e, ms)
    End Sub

    Friend Shared Sub khs(e As GTA.Entity, ms As Integer, slot As Action(Of GTA.Entity, Integer))
        slot(e, ms)
    End Sub
End Class
