''' <summary>Calls of the form (Vector3, Vector3, Single, IntersectOptions) As RaycastResult: World.RaycastCapsule.</summary>
Friend NotInheritable Class RaycastProbe
    ''' <summary>
    ''' AddressOf binds to the four-parameter World.RaycastCapsule overload that matches this
    ''' delegate.
    ''' </summary>
    Friend Shared Cast As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.RaycastResult) = AddressOf GTA.World.RaycastCapsule

    ''' <summary>
    ''' Runs the slot it is given, not Cast.
    ''' </summary>
    Friend Shared Function Invoke(source As GTA.Math.Vector3, target As GTA.Math.Vector3, radius As Single, options As GTA.IntersectOptions, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, radius, options)
    End Function
End Class
