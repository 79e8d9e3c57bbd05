''' <summary>Calls of the form (Vehicle, VehicleSeat) As Ped: Vehicle.GetPedOnSeat.</summary>
Friend NotInheritable Class SeatOccupant
    ''' <summary>
    ''' CType to Vehicle, then GetPedOnSeat for the given seat; an object that is not a Vehicle
    ''' throws.
    ''' </summary>
    Friend Shared jib As Func(Of Object, GTA.VehicleSeat, GTA.Ped) = Function(v, seat) CType(v, GTA.Vehicle).GetPedOnSeat(seat)
    ''' <summary>
    ''' GetPedOnSeat and Handler copy jib at initialization, so jib must be declared first.
    ''' </summary>
    Friend Shared GetPedOnSeat As Func(Of Object, GTA.VehicleSeat, GTA.Ped) = jib
    Friend Shared Handler As Func(Of Object, GTA.VehicleSeat, GTA.Ped) = jib

    ''' <summary>
    ''' jic, Invoke and GetOccupant are identical forwarders to the slot.
    ''' </summary>
    Friend Shared Function jic(v As Object, seat As GTA.VehicleSeat, slot As Func(Of Object, GTA.VehicleSeat, GTA.Ped)) As GTA.Ped
        Return slot(v, seat)
    End Function

    Friend Shared Function Invoke(v As Object, seat As GTA.VehicleSeat, slot As Func(Of Object, GTA.VehicleSeat, GTA.Ped)) As GTA.Ped
        Return slot(v, seat)
    End Function

    Friend Shared Function GetOccupant(v As Object, seat As GTA.VehicleSeat, slot As Func(Of Object, GTA.VehicleSeat, GTA.Ped)) As GTA.Ped
        Return slot(v, seat)
    End Function
End Class
