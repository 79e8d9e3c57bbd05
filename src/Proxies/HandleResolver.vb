''' <summary>Calls of the form (Object) As ScriptHost: the menu of a settings table.</summary>
Friend NotInheritable Class HandleResolver
    Friend Shared ici As Func(Of Object, Menu.ScriptHost) = Function(t) DirectCast(t, PedTracking.PedSystem.Entity2).GetHost()
    ' PBS.4:188 passes the context's AttackProfile (PedContext.Handle); a settings table is taken too
    Friend Shared ResolveBlip As Func(Of Object, Menu.ScriptHost) = Function(t) If(TypeOf t Is Global.Game.Animation.AttackProfile, DirectCast(t, Global.Game.Animation.AttackProfile).GetHost(), ici(t))
    Friend Shared Target01 As Func(Of Object, Menu.ScriptHost) = ici
    Friend Shared Resolver As Func(Of Object, Menu.ScriptHost) = ici
    Friend Shared DefaultTarget As Func(Of Object, Menu.ScriptHost) = ici

    Friend Shared Function ick(table As Object, slot As Func(Of Object, Menu.ScriptHost)) As Menu.ScriptHost
        Return slot(table)
    End Function

    Friend Shared Function Resolve(table As Object, slot As Func(Of Object, Menu.ScriptHost)) As Menu.ScriptHost
        Return slot(table)
    End Function

    Friend Shared Function Run(table As Object, slot As Func(Of Object, Menu.ScriptHost)) As Menu.ScriptHost
        Return slot(table)
    End Function
End Class
