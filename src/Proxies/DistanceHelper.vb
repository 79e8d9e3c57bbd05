''' <summary>Calls of the form (GTA.RaycastResult) As GTA.Math.Vector3.</summary>
Friend NotInheritable Class DistanceHelper
    ''' <summary>
    ''' Returns the ray hit's coordinates. HitPosition, HitPositionAccessor, Op and iyz are copies
    ''' of this delegate.
    ''' </summary>
    Friend Shared HitPoint As Func(Of GTA.RaycastResult, GTA.Math.Vector3) = Function(r) r.HitCoords
    Friend Shared HitPosition As Func(Of GTA.RaycastResult, GTA.Math.Vector3) = HitPoint
    Friend Shared HitPositionAccessor As Func(Of GTA.RaycastResult, GTA.Math.Vector3) = HitPoint
    Friend Shared Op As Func(Of GTA.RaycastResult, GTA.Math.Vector3) = HitPoint
    Friend Shared iyz As Func(Of GTA.RaycastResult, GTA.Math.Vector3) = HitPoint
    ''' <summary>
    ''' iza is the only field that returns the surface normal instead of the hit point, so passing
    ''' it to GetHitPosition gives a direction, not a position.
    ''' </summary>
    Friend Shared iza As Func(Of GTA.RaycastResult, GTA.Math.Vector3) = Function(r) r.SurfaceNormal

    ''' <summary>
    ''' Get is a Visual Basic keyword, so the name needs brackets. This function and the other four
    ''' only return slot(hit).
    ''' </summary>
    Friend Shared Function [Get](hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(hit)
    End Function

    Friend Shared Function GetHitPosition(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(hit)
    End Function

    Friend Shared Function GetPoint(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(hit)
    End Function

    Friend Shared Function Invoke(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(hit)
    End Function

    Friend Shared Function izb(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(hit)
    End Function
End Class
