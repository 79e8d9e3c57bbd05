''' <summary>Calls of the form (Vehicle) As Ped(): the occupants of a vehicle.</summary>
Friend NotInheritable Class VehicleHelper
    Friend Shared Occupants As Func(Of GTA.Vehicle, GTA.Ped()) = Function(v) v.Occupants

    Friend Shared Function GetOccupants(vehicle As GTA.Vehicle, slot As Func(Of GTA.Vehicle, GTA.Ped())) As GTA.Ped()
        Return slot(vehicle)
    End Function

    Friend Shared Function GetOccupants(vehicle As GTA.Vehicle) As GTA.Ped()
        Return Occupants(vehicle)
    End Function
End Class
