''' <summary>Calls of the form (Single): the time scale and the gameplay camera's relative heading and pitch.</summary>
Friend NotInheritable Class HudMetrics
    Friend Shared TimeScale As Action(Of Single) = Sub(v As Single) GTA.Game.TimeScale = v
    Friend Shared jhr As Action(Of Single) = Sub(v As Single) GTA.GameplayCamera.RelativeHeading = v
    Friend Shared jht As Action(Of Single) = Sub(v As Single) GTA.GameplayCamera.RelativePitch = v

    Friend Shared Sub Run(v As Single, slot As Action(Of Single))
        slot(v)
    End Sub

    Friend Shared Sub jhu(v As Single, slot As Action(Of Single))
        slot(v)
    End Sub
End Class
