''' <summary>Calls of the form (ScriptHost, Integer, String, String, Integer) As Integer: ScriptHost.PromptChoice, an on-screen prompt for a whole number.</summary>
Friend NotInheritable Class IntegerEditor
    Friend Shared EditSlot As Func(Of Object, Integer, String, String, Integer, Integer) = Function(host As Object, value As Integer, message As String, defaultText As String, maxLength As Integer) DirectCast(host, Menu.ScriptHost).PromptChoice(value, message, defaultText, maxLength)

    Friend Shared Function Edit(host As Object, value As Integer, message As String, defaultText As String, maxLength As Integer, slot As Func(Of Object, Integer, String, String, Integer, Integer)) As Integer
        Return slot(host, value, message, defaultText, maxLength)
    End Function
End Class
