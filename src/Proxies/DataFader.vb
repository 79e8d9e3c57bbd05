''' <summary>Calls of the form (GrabController, Boolean, Double): GrabController.StartRecovery(enable, speed), as DataSwitch.</summary>
Friend NotInheritable Class DataFader
    Friend Shared Target As Action(Of Grabbing.GrabController, Boolean, Double) = Sub(g, enable, speed) g.StartRecovery(enable, speed)

    Friend Shared Sub Invoke(g As Grabbing.GrabController, enable As Boolean, speed As Double, slot As Action(Of Grabbing.GrabController, Boolean, Double))
        slot(g, enable, speed)
    End Sub
End Class
