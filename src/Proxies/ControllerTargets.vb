''' <summary>Calls of the form (Object, GTA.Entity) As GTA.Math.Vector3.</summary>
Friend NotInheritable Class ControllerTargets
    ''' <summary>
    ''' Default slot for GetPosition. o must be a Grabbing.GrabController, or DirectCast throws
    ''' InvalidCastException before GetBonePosition runs.
    ''' </summary>
    Friend Shared GetPositionTarget As Func(Of Object, GTA.Entity, GTA.Math.Vector3) = Function(o, e) DirectCast(o, Grabbing.GrabController).GetBonePosition(e)

    ''' <summary>
    ''' GetPosition only calls the slot it is given, so the caller chooses GetPositionTarget or any
    ''' other delegate with the same shape.
    ''' </summary>
    Friend Shared Function GetPosition(o As Object, e As GTA.Entity, slot As Func(Of Object, GTA.Entity, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(o, e)
    End Function
End Class
