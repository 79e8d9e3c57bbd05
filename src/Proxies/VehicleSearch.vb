''' <summary>Calls of the form (GTA.Math.Vector3, Single) As GTA.Vehicle().</summary>
Friend NotInheritable Class VehicleSearch
    ''' <summary>
    ''' Asks World.GetNearbyVehicles for the vehicles within radius r of point c.
    ''' </summary>
    Friend Shared FindFn As Func(Of GTA.Math.Vector3, Single, GTA.Vehicle()) = Function(c, r) GTA.World.GetNearbyVehicles(c, r)
    ''' <summary>
    ''' Copies FindFn. It depends on FindFn being declared first, or it would start as Nothing.
    ''' </summary>
    Friend Shared GetVehiclesFn As Func(Of GTA.Math.Vector3, Single, GTA.Vehicle()) = FindFn
    ''' <summary>
    ''' Holds the same delegate as FindFn and GetVehiclesFn.
    ''' </summary>
    Friend Shared jqm As Func(Of GTA.Math.Vector3, Single, GTA.Vehicle()) = FindFn

    ''' <summary>
    ''' Returns what slot returns for center and radius.
    ''' </summary>
    Friend Shared Function Find(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Vehicle())) As GTA.Vehicle()
        Return slot(center, radius)
    End Function

    ''' <summary>
    ''' Has the same body as Find.
    ''' </summary>
    Friend Shared Function GetVehicles(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Vehicle())) As GTA.Vehicle()
        Return slot(center, radius)
    End Function

    ''' <summary>
    ''' Has the same body as Find and GetVehicles.
    ''' </summary>
    Friend Shared Function jqn(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Vehicle())) As GTA.Vehicle()
        Return slot(center, radius)
    End Function
End Class
