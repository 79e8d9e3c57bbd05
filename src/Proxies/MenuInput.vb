''' <summary>
''' Calls of the forms (ScriptHost, Keys) As menuResult: ScriptHost.HandleKey; and (menu, KeyEventArgs)
''' As Boolean: the same handler for a pressed key, True when the menu took it (a result other than none).
''' </summary>
Friend NotInheritable Class MenuInput
    Friend Shared ProcessSlot As Func(Of Object, System.Windows.Forms.Keys, Menu.ScriptHost.menuResult) = Function(host As Object, key As System.Windows.Forms.Keys) DirectCast(host, Menu.ScriptHost).HandleKey(key)

    Friend Shared ForOverlay As Func(Of Object, System.Windows.Forms.KeyEventArgs, Boolean) = Function(host As Object, e As System.Windows.Forms.KeyEventArgs) DirectCast(host, Menu.ScriptHost).HandleKey(e.KeyCode) <> Menu.ScriptHost.menuResult.none
    Friend Shared ForMenu As Func(Of Object, System.Windows.Forms.KeyEventArgs, Boolean) = ForOverlay

    Friend Shared Function Process(host As Object, key As System.Windows.Forms.Keys, slot As Func(Of Object, System.Windows.Forms.Keys, Menu.ScriptHost.menuResult)) As Menu.ScriptHost.menuResult
        Return slot(host, key)
    End Function

    Friend Shared Function Handle(host As Object, e As System.Windows.Forms.KeyEventArgs, slot As Func(Of Object, System.Windows.Forms.KeyEventArgs, Boolean)) As Boolean
        Return slot(host, e)
    End Function
End Class
