''' <summary>Calls of the form (String): writes a line to the mod's error log.</summary>
Friend NotInheritable Class ErrorLogger2
    Friend Shared jrt As Action(Of String) = Sub(t As String) Global.Game.Animation.LogError(t)

    Friend Shared Sub jru(text As String, slot As Action(Of String))
        slot(text)
    End Sub
End Class
