''' <summary>Calls of the form (ScriptHost) As MenuItem: the menu's selected item, ScriptHost.GetSelectedOption.</summary>
Friend NotInheritable Class RecordLookup
    Friend Shared Target01 As Func(Of Menu.ScriptHost, Menu.ScriptHost.MenuItem) = Function(h) h.GetSelectedOption()

    Friend Shared Function Run(host As Menu.ScriptHost, slot As Func(Of Menu.ScriptHost, Menu.ScriptHost.MenuItem)) As Menu.ScriptHost.MenuItem
        Return slot(host)
    End Function
End Class
