''' <summary>Calls of the form (ScriptHost) As MenuItem: the menu's selected row (ScriptHost.GetSelectedOption).</summary>
Friend NotInheritable Class HostAccess
    Friend Shared GetVariablesSlot As Func(Of Object, Menu.ScriptHost.MenuItem) = Function(host As Object) DirectCast(host, Menu.ScriptHost).GetSelectedOption()

    Friend Shared Function GetVariables(host As Object, slot As Func(Of Object, Menu.ScriptHost.MenuItem)) As Menu.ScriptHost.MenuItem
        Return slot(host)
    End Function
End Class
