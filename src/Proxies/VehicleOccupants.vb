''' <summary>Calls of the form (Vehicle) As Ped(): the occupants of a vehicle; (Vehicle, Object, WeaponHash, Boolean): the occupants picked from it.</summary>
Friend NotInheritable Class VehicleOccupants
    Friend Shared [Default] As Func(Of GTA.Vehicle, GTA.Ped()) = Function(v) v.Occupants
    Friend Shared Op As Func(Of GTA.Vehicle, GTA.Ped()) = [Default]
    Friend Shared OccupantsOp As Func(Of GTA.Vehicle, Object, GTA.Native.WeaponHash, Boolean, GTA.Ped()) = AddressOf SelectOccupants

    Friend Shared Function [Get](v As GTA.Vehicle, slot As Func(Of GTA.Vehicle, GTA.Ped())) As GTA.Ped()
        Return slot(v)
    End Function

    Friend Shared Function GetPeds(v As GTA.Vehicle, slot As Func(Of GTA.Vehicle, GTA.Ped())) As GTA.Ped()
        Return slot(v)
    End Function

    Friend Shared Function GetOccupants(v As GTA.Vehicle, exclude As Object, weapon As GTA.Native.WeaponHash, includeDriver As Boolean, slot As Func(Of GTA.Vehicle, Object, GTA.Native.WeaponHash, Boolean, GTA.Ped())) As GTA.Ped()
        Return slot(v, exclude, weapon, includeDriver)
    End Function

    ''' <summary>The occupants other than exclude, the driver only when includeDriver is set.</summary>
    Private Shared Function SelectOccupants(v As GTA.Vehicle, exclude As Object, weapon As GTA.Native.WeaponHash, includeDriver As Boolean) As GTA.Ped()
        Dim picked As New List(Of GTA.Ped)
        For Each occupant As GTA.Ped In v.Occupants
            If occupant Is Nothing OrElse occupant Is exclude Then Continue For
            If Not includeDriver AndAlso occupant Is v.Driver Then Continue For
            picked.Add(occupant)
        Next
        Return picked.ToArray()
    End Function
End Class
