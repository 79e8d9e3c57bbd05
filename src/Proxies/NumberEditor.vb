''' <summary>Calls of the form (ScriptHost, Double, String, String, Integer) As Double: ScriptHost.PromptValue, an on-screen prompt for a number.</summary>
Friend NotInheritable Class NumberEditor
    Friend Shared EditSlot As Func(Of Object, Double, String, String, Integer, Double) = Function(host As Object, value As Double, message As String, defaultText As String, maxLength As Integer) DirectCast(host, Menu.ScriptHost).PromptValue(value, message, defaultText, maxLength)

    Friend Shared Function Edit(host As Object, value As Double, message As String, defaultText As String, maxLength As Integer, slot As Func(Of Object, Double, String, String, Integer, Double)) As Double
        Return slot(host, value, message, defaultText, maxLength)
    End Function
End Class
