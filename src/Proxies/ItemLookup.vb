''' <summary>Calls of the form (ScriptHost, String) As MenuItem: a menu item found by its caption.</summary>
Friend NotInheritable Class ItemLookup
    Friend Shared DefaultTarget As Func(Of Menu.ScriptHost, String, Menu.ScriptHost.MenuItem) = Function(h, c) DirectCast(h.CurrentLine, Menu.ScriptHost.MenuPage).FindItemByName(c)

    Friend Shared Function Find(host As Menu.ScriptHost, caption As String, slot As Func(Of Menu.ScriptHost, String, Menu.ScriptHost.MenuItem)) As Menu.ScriptHost.MenuItem
        Return slot(host, caption)
    End Function
End Class
