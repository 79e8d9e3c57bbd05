''' <summary>Calls of the form (PedContext, Object): the special attack of the character.</summary>
Friend NotInheritable Class ValueWriter
    Friend Shared Setter As Action(Of Object, Object) = Sub(c, v) DirectCast(c, App.PedBehaviorScript.PedContext).SetSpecialAttack(v)
    Friend Shared Handler As Action(Of Object, Object) = Setter

    Friend Shared Sub Invoke(context As Object, value As Object, slot As Action(Of Object, Object))
        slot(context, value)
    End Sub

    Friend Shared Sub Write(context As Object, value As Object, slot As Action(Of Object, Object))
        slot(context, value)
    End Sub
End Class
