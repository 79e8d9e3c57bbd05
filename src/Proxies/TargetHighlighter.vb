''' <summary>Calls of the form (PedContext, Entity, Vector3, Boolean): PedContext.ReactToHit.</summary>
Friend NotInheritable Class TargetHighlighter
    ''' <summary>
    ''' Casts to PedContext and calls ReactToHit with the entity, vector and flag; MarkOp copies
    ''' this delegate at initialization.
    ''' </summary>
    Friend Shared krc As Action(Of Object, GTA.Entity, GTA.Math.Vector3, Boolean) = Sub(c As Object, e As GTA.Entity, v As GTA.Math.Vector3, disabledControl As Boolean) DirectCast(c, App.PedBehaviorScript.PedContext).ReactToHit(e, v, disabledControl)
    Friend Shared MarkOp As Action(Of Object, GTA.Entity, GTA.Math.Vector3, Boolean) = krc

    ''' <summary>
    ''' krd and Mark are identical forwarders.
    ''' </summary>
    Friend Shared Sub krd(c As Object, e As GTA.Entity, v As GTA.Math.Vector3, disabledControl As Boolean, slot As Action(Of Object, GTA.Entity, GTA.Math.Vector3, Boolean))
        slot(c, e, v, disabledControl)
    End Sub

    Friend Shared Sub Mark(c As Object, e As GTA.Entity, v As GTA.Math.Vector3, disabledControl As Boolean, slot As Action(Of Object, GTA.Entity, GTA.Math.Vector3, Boolean))
        slot(c, e, v, disabledControl)
    End Sub
End Class
