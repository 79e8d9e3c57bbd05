''' <summary>Calls of the form (Object, Boolean, Boolean, Boolean) As Object.</summary>
Friend NotInheritable Class LimbQuery
    Friend Shared StateTarget As Func(Of Object, Boolean, Boolean, Boolean, Object) = Function(a, b, c, d) DirectCast(a, Global.Menu.ScriptHost.Incidents).RunMenuTick(b, c, d)

    Friend Shared Function Query(a As Object, b As Boolean, c As Boolean, d As Boolean, slot As Func(Of Object, Boolean, Boolean, Boolean, Object)) As Object
        Return slot(a, b, c, d)
    End Function
End Class
