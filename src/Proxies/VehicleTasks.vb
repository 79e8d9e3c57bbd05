''' <summary>Calls of the form (Tasks, Vehicle): Tasks.WarpOutOfVehicle (the driver pulled out of the car).</summary>
Friend NotInheritable Class VehicleTasks
    Friend Shared LeaveVehicle As Action(Of GTA.Tasks, Object) = Sub(t As GTA.Tasks, v As Object) t.WarpOutOfVehicle(DirectCast(v, GTA.Vehicle))

    Friend Shared Sub Invoke(t As GTA.Tasks, v As Object, slot As Action(Of GTA.Tasks, Object))
        slot(t, v)
    End Sub
End Class
