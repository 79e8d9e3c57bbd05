''' <summary>Calls of the form (ScriptHost, String, String, String, Integer) As String: ScriptHost.PromptText, an on-screen prompt for text.</summary>
Friend NotInheritable Class TextInput
    Friend Shared EditSlot As Func(Of Object, String, String, String, Integer, String) = Function(host As Object, value As String, message As String, defaultText As String, maxLength As Integer) DirectCast(host, Menu.ScriptHost).PromptText(value, message, defaultText, maxLength)

    Friend Shared Function Edit(host As Object, value As String, message As String, defaultText As String, maxLength As Integer, slot As Func(Of Object, String, String, String, Integer, String)) As String
        Return slot(host, value, message, defaultText, maxLength)
    End Function
End Class
