''' <summary>Calls of the form (GrabController, Boolean, Double): GrabController.StartRecovery(enable, speed).</summary>
Friend NotInheritable Class zq
    Friend Shared ktb As Action(Of Grabbing.GrabController, Boolean, Double) = Sub(g, enable, speed) g.StartRecovery(enable, speed)

    Friend Shared Sub ktc(g As Grabbing.GrabController, enable As Boolean, speed As Double, slot As Action(Of Grabbing.GrabController, Boolean, Double))
        slot(g, enable, speed)
    End Sub
End Class
