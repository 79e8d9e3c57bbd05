''' <summary>Calls of the form (Tasks, Vehicle, VehicleSeat): Tasks.WarpIntoVehicle.</summary>
Friend NotInheritable Class SeatTasks
    ''' <summary>
    ''' Only the vehicle arrives as Object and is cast; the Tasks and the seat are typed, so the
    ''' compiler checks them.
    ''' </summary>
    Friend Shared WarpIntoVehicle As Action(Of GTA.Tasks, Object, GTA.VehicleSeat) = Sub(t As GTA.Tasks, v As Object, seat As GTA.VehicleSeat) t.WarpIntoVehicle(DirectCast(v, GTA.Vehicle), seat)

    ''' <summary>
    ''' Forwards all three arguments to the slot unchanged.
    ''' </summary>
    Friend Shared Sub Invoke(t As GTA.Tasks, v As Object, seat As GTA.VehicleSeat, slot As Action(Of GTA.Tasks, Object, GTA.VehicleSeat))
        slot(t, v, seat)
    End Sub
End Class
