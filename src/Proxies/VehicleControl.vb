''' <summary>Calls of the form (Vehicle, Boolean, Boolean): the native SET_VEHICLE_ENGINE_ON(vehicle, on, instantly).</summary>
Friend NotInheritable Class VehicleControl
    Friend Shared EngineOp As Action(Of GTA.Vehicle, Boolean, Boolean) = Sub(v As GTA.Vehicle, engineOn As Boolean, instantly As Boolean) GTA.Native.Function.Call(CType(&H2497C4717C8B881EUL, GTA.Native.Hash), v, engineOn, instantly)

    Friend Shared Sub SetEngine(v As GTA.Vehicle, engineOn As Boolean, instantly As Boolean, slot As Action(Of GTA.Vehicle, Boolean, Boolean))
        slot(v, engineOn, instantly)
    End Sub
End Class
