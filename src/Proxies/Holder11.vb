''' <summary>Calls of the form (ScriptHost) As String: the menu's filter text, shown on its search row.</summary>
Friend NotInheritable Class Holder11
    Friend Shared Holder11Slot09 As Func(Of Object, String) = Function(host As Object) DirectCast(host, Menu.ScriptHost).filter

    Friend Shared Function Invoke(host As Object, slot As Func(Of Object, String)) As String
        Return slot(host)
    End Function
End Class
