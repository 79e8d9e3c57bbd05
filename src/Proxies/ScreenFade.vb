''' <summary>Calls of the form (Boolean, Integer): the screen fades out (True) or in.</summary>
Friend NotInheritable Class ScreenFade
    Friend Shared FadeAction As Action(Of Boolean, Integer) = AddressOf Game.Animation.FadeScreen

    Friend Shared Sub Fade(fadeOut As Boolean, duration As Integer, slot As Action(Of Boolean, Integer))
        slot(fadeOut, duration)
    End Sub
End Class
