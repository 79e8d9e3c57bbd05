''' <summary>Calls of the form (Tasks, Vehicle, Boolean): Tasks.LeaveVehicle(vehicle, closeDoor).</summary>
Friend NotInheritable Class Holder21
    ''' <summary>
    ''' The vehicle parameter is typed Entity but cast to Vehicle, so passing a ped or prop throws
    ''' InvalidCastException before LeaveVehicle runs.
    ''' </summary>
    Friend Shared Holder21Slot01 As Action(Of GTA.Tasks, GTA.Entity, Boolean) = Sub(t As GTA.Tasks, v As GTA.Entity, closeDoor As Boolean) t.LeaveVehicle(DirectCast(v, GTA.Vehicle), closeDoor)

    ''' <summary>
    ''' lqz only forwards its arguments to the slot.
    ''' </summary>
    Friend Shared Sub lqz(t As GTA.Tasks, v As GTA.Entity, closeDoor As Boolean, slot As Action(Of GTA.Tasks, GTA.Entity, Boolean))
        slot(t, v, closeDoor)
    End Sub
End Class
