''' <summary>Calls of the form (Entity, Integer, Integer, Integer): lowers a damaged vehicle's engine, body and petrol tank health.</summary>
Friend NotInheritable Class PedMovement
    ''' <summary>
    ''' Binds ReduceVehicleHealth. The three Integers are taken as engine, body and petrol tank
    ''' amounts in that order, so swapping arguments changes which health drops.
    ''' </summary>
    Friend Shared knv As Action(Of GTA.Entity, Integer, Integer, Integer) = AddressOf Game.Animation.ReduceVehicleHealth
    ''' <summary>
    ''' PushOp and ApplyHandler copy this reference when the class initializes.
    ''' </summary>
    Friend Shared PushOp As Action(Of GTA.Entity, Integer, Integer, Integer) = knv
    Friend Shared ApplyHandler As Action(Of GTA.Entity, Integer, Integer, Integer) = knv

    ''' <summary>
    ''' knw, Push and Apply all forward to the slot argument.
    ''' </summary>
    Friend Shared Sub knw(e As GTA.Entity, engine As Integer, body As Integer, petrolTank As Integer, slot As Action(Of GTA.Entity, Integer, Integer, Integer))
        slot(e, engine, body, petrolTank)
    End Sub

    Friend Shared Sub Push(e As GTA.Entity, engine As Integer, body As Integer, petrolTank As Integer, slot As Action(Of GTA.Entity, Integer, Integer, Integer))
        slot(e, engine, body, petrolTank)
    End Sub

    Friend Shared Sub Apply(e As GTA.Entity, engine As Integer, body As Integer, petrolTank As Integer, slot As Action(Of GTA.Entity, Integer, Integer, Integer))
        slot(e, engine, body, petrolTank)
    End Sub
End Class
