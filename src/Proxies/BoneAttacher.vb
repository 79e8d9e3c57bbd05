''' <summary>Calls of the form (Tasks, Vehicle): the ped is taken out of the vehicle.</summary>
Friend NotInheritable Class BoneAttacher
    Friend Shared DefaultTarget As Action(Of GTA.Tasks, GTA.Vehicle) = Sub(t, v) t.WarpOutOfVehicle(v)

    Friend Shared Sub Attach(tasks As GTA.Tasks, vehicle As GTA.Vehicle, slot As Action(Of GTA.Tasks, GTA.Vehicle))
        slot(tasks, vehicle)
    End Sub
End Class
