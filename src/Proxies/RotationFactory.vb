''' <summary>Calls of the form (Vector3, Single) As Vector3: a random point around a position.</summary>
Friend NotInheritable Class RotationFactory
    ''' <summary>
    ''' Calls Around on p with d as the distance; the four fields below copy this delegate when the
    ''' class initialises, so they keep it if iuw is reassigned later.
    ''' </summary>
    Friend Shared iuw As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = Function(p, d) p.Around(d)
    Friend Shared ShiftHandler As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = iuw
    Friend Shared AroundOp As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = iuw
    Friend Shared AroundHandle As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = iuw
    Friend Shared AroundHandler As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = iuw

    ''' <summary>
    ''' iux, Shift, Offset and Around all pass position and distance to slot unchanged; which
    ''' delegate runs is the caller's choice, not any field of this class.
    ''' </summary>
    Friend Shared Function iux(position As GTA.Math.Vector3, distance As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(position, distance)
    End Function

    Friend Shared Function Shift(position As GTA.Math.Vector3, distance As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(position, distance)
    End Function

    Friend Shared Function Offset(position As GTA.Math.Vector3, distance As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(position, distance)
    End Function

    ''' <summary>
    ''' This Around shares its name with the Vector3 method, but runs only the slot it is given.
    ''' </summary>
    Friend Shared Function Around(position As GTA.Math.Vector3, distance As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(position, distance)
    End Function
End Class
