''' <summary>Calls of the form (GrabController, Vector3, Double, Boolean, Boolean): GrabController.ApplyForce, the move to a point.</summary>
Friend NotInheritable Class MoveTaskRunner
    Friend Shared RunSlot As Action(Of Grabbing.GrabController, GTA.Math.Vector3, Double, Boolean, Boolean) = Sub(g, position, speed, running, precise) g.ApplyForce(position, speed, running, precise)

    Friend Shared Sub Invoke(g As Grabbing.GrabController, position As GTA.Math.Vector3, speed As Double, running As Boolean, precise As Boolean, slot As Action(Of Grabbing.GrabController, GTA.Math.Vector3, Double, Boolean, Boolean))
        slot(g, position, speed, running, precise)
    End Sub
End Class
