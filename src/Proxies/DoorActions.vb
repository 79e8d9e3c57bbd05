''' <summary>Calls of the form (Vehicle, VehicleDoor): Vehicle.BreakDoor.</summary>
Friend NotInheritable Class DoorActions
    ''' <summary>
    ''' v is typed Object, so passing something that is not a Vehicle fails only at call time, with
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared Action As Action(Of Object, GTA.VehicleDoor) = Sub(v As Object, d As GTA.VehicleDoor) DirectCast(v, GTA.Vehicle).BreakDoor(d)

    Friend Shared Sub Invoke(v As Object, d As GTA.VehicleDoor, slot As Action(Of Object, GTA.VehicleDoor))
        slot(v, d)
    End Sub
End Class
