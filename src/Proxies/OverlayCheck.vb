''' <summary>Calls of the form (Incidents, Boolean, Boolean, Boolean) As Object: one pass of the incidents menu (Menu.ScriptHost.Incidents.RunMenuTick), as StateChecker.</summary>
Friend NotInheritable Class OverlayCheck
    Friend Shared EvaluateAccessor As Func(Of Object, Boolean, Boolean, Boolean, Object) = Function(m As Object, f As Boolean, s As Boolean, c As Boolean) DirectCast(m, Menu.ScriptHost.Incidents).RunMenuTick(f, s, c)

    Friend Shared Function Evaluate(menu As Object, force As Boolean, started As Boolean, clear As Boolean, slot As Func(Of Object, Boolean, Boolean, Boolean, Object)) As Object
        Return slot(menu, force, started, clear)
    End Function
End Class
