''' <summary>Calls of the form (Entity, Vector3, Vector3): Entity.ApplyForce(direction, rotation).</summary>
Friend NotInheritable Class Drawer
    ''' <summary>
    ''' Casts e to Entity and calls ApplyForce with f as the direction and r as the rotation. The
    ''' eight fields below copy this delegate when the class initializes.
    ''' </summary>
    Friend Shared klx As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3) = Sub(e As Object, f As GTA.Math.Vector3, r As GTA.Math.Vector3) DirectCast(e, GTA.Entity).ApplyForce(f, r)
    ''' <summary>
    ''' These are copies, so assigning a new delegate to klx later leaves ApplyForceSpin and the
    ''' rest still calling the original ApplyForce.
    ''' </summary>
    Friend Shared ApplyForceSpin As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3) = klx
    Friend Shared DrawOp As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3) = klx
    Friend Shared DrawSlot As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3) = klx
    Friend Shared DrawSource As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3) = klx
    Friend Shared DrawTarget As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3) = klx
    Friend Shared PlaceCall As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3) = klx
    Friend Shared PushHandler As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3) = klx
    Friend Shared Token As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3) = klx

    ''' <summary>
    ''' Draw, Invoke, Place, Push, Run and kly are identical forwarders. With any field of this
    ''' class as the slot, each applies a force to the entity; none draws or places anything itself.
    ''' </summary>
    Friend Shared Sub Draw(e As Object, direction As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(e, direction, rotation)
    End Sub

    Friend Shared Sub Invoke(e As Object, direction As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(e, direction, rotation)
    End Sub

    Friend Shared Sub Place(e As Object, direction As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(e, direction, rotation)
    End Sub

    Friend Shared Sub Push(e As Object, direction As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(e, direction, rotation)
    End Sub

    Friend Shared Sub Run(e As Object, direction As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(e, direction, rotation)
    End Sub

    ''' <summary>
    ''' e is not checked here; a non-Entity fails inside the slot with InvalidCastException.
    ''' </summary>
    Friend Shared Sub kly(e As Object, direction As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(e, direction, rotation)
    End Sub
End Class
