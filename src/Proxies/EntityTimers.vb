''' <summary>Calls of the form (Entity, Integer, Boolean): the mod's timed clean-up of an entity.</summary>
Friend NotInheritable Class EntityTimers
    Friend Shared ScheduleCall As Action(Of GTA.Entity, Integer, Boolean) = AddressOf Global.Game.Animation.DeleteAfter
    Friend Shared ScheduleHandler As Action(Of GTA.Entity, Integer, Boolean) = ScheduleCall
    Friend Shared ScheduleToken As Action(Of GTA.Entity, Integer, Boolean) = ScheduleCall

    Friend Shared Sub Schedule(e As GTA.Entity, ms As Integer, p3 As Boolean, slot As Action(Of GTA.Entity, Integer, Boolean))
        slot(e, ms, p3)
    End Sub
End Class
