''' <summary>Calls of the form (Model, Vector3) As Ped: World.CreatePed(Model, Vector3).</summary>
Friend NotInheritable Class Placement
    ''' <summary>
    ''' World.CreatePed is called with the model and position as given. CreateAccessor,
    ''' CreatePedHandler, SpawnPedHandler and SpawnToken copy this delegate at initialization, so
    ''' all five create a ped the same way.
    ''' </summary>
    Friend Shared iwv As Func(Of GTA.Model, GTA.Math.Vector3, GTA.Ped) = Function(m As GTA.Model, p As GTA.Math.Vector3) GTA.World.CreatePed(m, p)
    Friend Shared CreateAccessor As Func(Of GTA.Model, GTA.Math.Vector3, GTA.Ped) = iwv
    Friend Shared CreatePedHandler As Func(Of GTA.Model, GTA.Math.Vector3, GTA.Ped) = iwv
    Friend Shared SpawnPedHandler As Func(Of GTA.Model, GTA.Math.Vector3, GTA.Ped) = iwv
    Friend Shared SpawnToken As Func(Of GTA.Model, GTA.Math.Vector3, GTA.Ped) = iwv

    ''' <summary>
    ''' CreatePed, Spawn, SpawnPed and iww each return whatever slot returns, so the created ped, or
    ''' Nothing if the slot yields none, comes straight from the chosen delegate.
    ''' </summary>
    Friend Shared Function CreatePed(m As GTA.Model, p As GTA.Math.Vector3, slot As Func(Of GTA.Model, GTA.Math.Vector3, GTA.Ped)) As GTA.Ped
        Return slot(m, p)
    End Function

    Friend Shared Function Spawn(m As GTA.Model, p As GTA.Math.Vector3, slot As Func(Of GTA.Model, GTA.Math.Vector3, GTA.Ped)) As GTA.Ped
        Return slot(m, p)
    End Function

    Friend Shared Function SpawnPed(m As GTA.Model, p As GTA.Math.Vector3, slot As Func(Of GTA.Model, GTA.Math.Vector3, GTA.Ped)) As GTA.Ped
        Return slot(m, p)
    End Function

    Friend Shared Function iww(m As GTA.Model, p As GTA.Math.Vector3, slot As Func(Of GTA.Model, GTA.Math.Vector3, GTA.Ped)) As GTA.Ped
        Return slot(m, p)
    End Function
End Class
