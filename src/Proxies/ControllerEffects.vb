''' <summary>Calls of the form (Object, Double).</summary>
Friend NotInheritable Class ControllerEffects
    ''' <summary>
    ''' Both delegates share the (controller, rate) shape, so Run passes the same Double to
    ''' CheckAnimation or PlayMovement, depending on which is supplied.
    ''' </summary>
    Friend Shared EnterTarget As Action(Of Object, Double) = Sub(o, r) DirectCast(o, Grabbing.GrabController).CheckAnimation(r)
    Friend Shared ExitTarget As Action(Of Object, Double) = Sub(o, r) DirectCast(o, Grabbing.GrabController).PlayMovement(r)

    Friend Shared Sub Run(o As Object, rate As Double, slot As Action(Of Object, Double))
        slot(o, rate)
    End Sub
End Class
