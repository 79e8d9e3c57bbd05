''' <summary>Calls of the form (String, Double): sets the screen's timecycle modifier and its strength.</summary>
Friend NotInheritable Class ScreenEffects
    Friend Shared ShowFn As Action(Of String, Double) = AddressOf Game.Animation.SetTimecycleModifier

    Friend Shared Sub Show(modifier As String, strength As Double, slot As Action(Of String, Double))
        slot(modifier, strength)
    End Sub
End Class
