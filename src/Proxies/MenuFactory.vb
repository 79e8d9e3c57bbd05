''' <summary>Calls of the form (ScriptHost, String, String, String, Integer, Boolean, Object, Boolean) As MenuItem: ScriptHost.AddItem, a new row of the menu.</summary>
Friend NotInheritable Class MenuFactory
    Friend Shared CreateTarget As Func(Of Object, String, String, String, Integer, Boolean, Object, Boolean, Menu.ScriptHost.MenuItem) = Function(host As Object, caption As String, text As String, value As String, index As Integer, localize As Boolean, payload As Object, disabled As Boolean) DirectCast(host, Menu.ScriptHost).AddItem(caption, text, value, index, localize, payload, disabled)

    Friend Shared Function Create(host As Object, caption As String, text As String, value As String, index As Integer, localize As Boolean, payload As Object, disabled As Boolean, slot As Func(Of Object, String, String, String, Integer, Boolean, Object, Boolean, Menu.ScriptHost.MenuItem)) As Menu.ScriptHost.MenuItem
        Return slot(host, caption, text, value, index, localize, payload, disabled)
    End Function
End Class
