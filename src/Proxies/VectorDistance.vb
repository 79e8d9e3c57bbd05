''' <summary>Calls of the form (Vector3, Vector3) As Single: the distance between two points; DistanceCalc is another name of this class.</summary>
Friend NotInheritable Class VectorDistance
    ''' <summary>
    ''' Straight-line distance in all three axes: from (0,0,0) to (3,4,12) it is 13, and it is 0 for
    ''' equal points.
    ''' </summary>
    Friend Shared [Default] As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = Function(a, b) a.DistanceTo(b)
    ''' <summary>
    ''' Each alias from here through iiq copies Default at class initialisation, so all of them
    ''' measure in 3D. Reassigning Default later does not redirect them.
    ''' </summary>
    Friend Shared DistanceFn As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared DistanceOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared DistanceTo As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared MeasureCall As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared MeasureOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared Op As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared Token As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared iip As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared Between As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared Distance3D As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared DistanceAccessor As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared DistanceFunc As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared DistanceHandle As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared GetDistanceHandle As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared Target As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    Friend Shared iiq As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = [Default]
    ''' <summary>
    ''' Ignores height and measures in the X-Y plane only: the same points (0,0,0) and (3,4,12) give
    ''' 5. Only FlatDistanceOp and Distance2D below share this 2D delegate.
    ''' </summary>
    Friend Shared DistanceTo2D As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = Function(a, b) a.DistanceTo2D(b)
    Friend Shared FlatDistanceOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = DistanceTo2D
    Friend Shared Distance2D As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single) = DistanceTo2D

    ''' <summary>
    ''' Apply, Distance, GetDistance, Invoke, Measure, Run and iir only invoke the slot, so whether
    ''' a call is 2D or 3D depends entirely on the delegate passed. Distance with DistanceTo2D
    ''' returns the flat distance.
    ''' </summary>
    Friend Shared Function Apply(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single)) As Single
        Return slot(a, b)
    End Function

    Friend Shared Function Distance(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single)) As Single
        Return slot(a, b)
    End Function

    Friend Shared Function GetDistance(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single)) As Single
        Return slot(a, b)
    End Function

    Friend Shared Function Invoke(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single)) As Single
        Return slot(a, b)
    End Function

    Friend Shared Function Measure(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single)) As Single
        Return slot(a, b)
    End Function

    Friend Shared Function Run(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single)) As Single
        Return slot(a, b)
    End Function

    Friend Shared Function iir(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single)) As Single
        Return slot(a, b)
    End Function
End Class
