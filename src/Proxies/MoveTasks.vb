''' <summary>Calls of the form (GrabController, Vector3, Double, Boolean, Boolean): GrabController.ApplyForce(position, speed, running, precise).</summary>
Friend NotInheritable Class MoveTasks
    ''' <summary>
    ''' Takes the controller as Object and casts it, so a wrong type fails only when the call runs,
    ''' with InvalidCastException.
    ''' </summary>
    Friend Shared GoToPointSource As Action(Of Object, GTA.Math.Vector3, Double, Boolean, Boolean) = Sub(g As Object, position As GTA.Math.Vector3, speed As Double, running As Boolean, precise As Boolean) DirectCast(g, Grabbing.GrabController).ApplyForce(position, speed, running, precise)

    ''' <summary>
    ''' All five arguments pass unchanged and in order to the given slot.
    ''' </summary>
    Friend Shared Sub GoToPoint(g As Object, position As GTA.Math.Vector3, speed As Double, running As Boolean, precise As Boolean, slot As Action(Of Object, GTA.Math.Vector3, Double, Boolean, Boolean))
        slot(g, position, speed, running, precise)
    End Sub
End Class
