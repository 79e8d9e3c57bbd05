''' <summary>Calls of the form (PedContext) As Entity: PedContext.GetCachedEntity (the special attack's victim).</summary>
Friend NotInheritable Class PedResolver
    Friend Shared PedReader As Func(Of Object, GTA.Entity) = Function(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).GetCachedEntity()

    Friend Shared Function GetPed(c As Object, slot As Func(Of Object, GTA.Entity)) As GTA.Entity
        Return slot(c)
    End Function
End Class
