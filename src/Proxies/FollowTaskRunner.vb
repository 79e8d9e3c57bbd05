''' <summary>Calls of the form (GrabController, Entity, Double, Boolean, Boolean, Integer, Vector3): GrabController.MoveTo.</summary>
Friend NotInheritable Class FollowTaskRunner
    ''' <summary>
    ''' g is already typed as GrabController, so no cast happens, but a Nothing g throws
    ''' NullReferenceException; arguments keep the order entity, speed, running, precise, timeout,
    ''' position.
    ''' </summary>
    Friend Shared RunSlot As Action(Of Grabbing.GrabController, GTA.Entity, Double, Boolean, Boolean, Integer, GTA.Math.Vector3) = Sub(g, e, speed, running, precise, timeout, position) g.MoveTo(e, speed, running, precise, timeout, position)

    ''' <summary>
    ''' Forwards to the given slot, which need not be RunSlot.
    ''' </summary>
    Friend Shared Sub Invoke(g As Grabbing.GrabController, e As GTA.Entity, speed As Double, running As Boolean, precise As Boolean, timeout As Integer, position As GTA.Math.Vector3, slot As Action(Of Grabbing.GrabController, GTA.Entity, Double, Boolean, Boolean, Integer, GTA.Math.Vector3))
        slot(g, e, speed, running, precise, timeout, position)
    End Sub
End Class
