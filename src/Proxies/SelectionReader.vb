''' <summary>Calls of the form (ScriptHost) As MenuItem: the selected menu item.</summary>
Friend NotInheritable Class SelectionReader
    Friend Shared DefaultTarget As Func(Of Menu.ScriptHost, Menu.ScriptHost.MenuItem) = Function(h) h.GetSelectedOption()

    Friend Shared Function GetSelection(host As Menu.ScriptHost, slot As Func(Of Menu.ScriptHost, Menu.ScriptHost.MenuItem)) As Menu.ScriptHost.MenuItem
        Return slot(host)
    End Function
End Class
