''' <summary>Calls of the form (String, Integer) As String.</summary>
Friend NotInheritable Class xj
    Friend Shared kjz As Func(Of String, Integer, String) = Function(a, b) GTA.Game.GetUserInput(a, b)

    Friend Shared Function kka(a As String, b As Integer, slot As Func(Of String, Integer, String)) As String
        Return slot(a, b)
    End Function
End Class
