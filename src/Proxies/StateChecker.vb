''' <summary>Calls of the form (Incidents, Boolean, Boolean, Boolean) As Object: one pass of the incidents menu.</summary>
Friend NotInheritable Class StateChecker
    Friend Shared CheckAction As Func(Of Object, Boolean, Boolean, Boolean, Object) = Function(m, f, s, c) DirectCast(m, Menu.ScriptHost.Incidents).RunMenuTick(f, s, c)

    Friend Shared Function Check(menu As Object, force As Boolean, started As Boolean, clear As Boolean, slot As Func(Of Object, Boolean, Boolean, Boolean, Object)) As Object
        Return slot(menu, force, started, clear)
    End Function
End Class
