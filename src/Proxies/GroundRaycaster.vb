''' <summary>Calls of the form (GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions) As GTA.RaycastResult.</summary>
Friend NotInheritable Class GroundRaycaster
    ''' <summary>
    ''' Wraps World.Raycast so callers can hold the cast as a value; source and target are the two
    ''' ends of the ray, and options choose what it can hit.
    ''' </summary>
    Private Shared _Cast As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.RaycastResult) = Function(a, b, o) GTA.World.Raycast(a, b, o)
    Friend Shared Function Cast() As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.RaycastResult)
        Return _Cast
    End Function
    ''' <summary>
    ''' Op, _Raycast and RaycastAccessor copy _Cast as the shared fields initialize, which happens
    ''' in declaration order, so they must stay below _Cast or they would start as Nothing;
    ''' assigning _Cast later leaves them unchanged.
    ''' </summary>
    Friend Shared Op As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.RaycastResult) = _Cast
    Private Shared _Raycast As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.RaycastResult) = _Cast
    Friend Shared Function Raycast() As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.RaycastResult)
        Return _Raycast
    End Function
    Friend Shared RaycastAccessor As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.RaycastResult) = _Cast

    ''' <summary>
    ''' Cast, Invoke and Raycast with four arguments only run the given slot; the no-argument Cast
    ''' and Raycast overloads hand back a delegate instead, and argument count picks between them.
    ''' </summary>
    Friend Shared Function Cast(source As GTA.Math.Vector3, target As GTA.Math.Vector3, options As GTA.IntersectOptions, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, options)
    End Function

    Friend Shared Function Invoke(source As GTA.Math.Vector3, target As GTA.Math.Vector3, options As GTA.IntersectOptions, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, options)
    End Function

    Friend Shared Function Raycast(source As GTA.Math.Vector3, target As GTA.Math.Vector3, options As GTA.IntersectOptions, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, options)
    End Function
End Class
