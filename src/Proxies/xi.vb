''' <summary>Calls of the form (GTA.WindowTitle, String, Integer) As String.</summary>
Friend NotInheritable Class xi
    Friend Shared kjx As Func(Of GTA.WindowTitle, String, Integer, String) = Function(a, b, c) GTA.Game.GetUserInput(a, b, c)

    Friend Shared Function kjy(a As GTA.WindowTitle, b As String, c As Integer, slot As Func(Of GTA.WindowTitle, String, Integer, String)) As String
        Return slot(a, b, c)
    End Function
End Class
