''' <summary>Calls of the form (PedContext, AttackProfile): the attack panel of the character.</summary>
Friend NotInheritable Class ProfileLoader
    Friend Shared Loader As Action(Of Object, Object) = Sub(c, p) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyProfile(DirectCast(p, Game.Animation.AttackProfile))

    Friend Shared Sub Load(context As Object, profile As Object, slot As Action(Of Object, Object))
        slot(context, profile)
    End Sub
End Class
