''' <summary>Calls of the form (AttackState, TSpecialAttack, List(Of TSpecialAttack)).</summary>
Friend NotInheritable Class AttackDispatcher
    ''' <summary>
    ''' Handler is strongly typed, so no cast happens. It calls AddIfAvailable on s with the attack
    ''' and the list it receives.
    ''' </summary>
    Friend Shared Handler As Action(Of App.PedBehaviorScript.AttackState, App.PedBehaviorScript.TSpecialAttack, List(Of App.PedBehaviorScript.TSpecialAttack)) = Sub(s, attack, list) s.AddIfAvailable(attack, list)

    Friend Shared Sub Dispatch(s As App.PedBehaviorScript.AttackState, attack As App.PedBehaviorScript.TSpecialAttack, list As List(Of App.PedBehaviorScript.TSpecialAttack), slot As Action(Of App.PedBehaviorScript.AttackState, App.PedBehaviorScript.TSpecialAttack, List(Of App.PedBehaviorScript.TSpecialAttack)))
        slot(s, attack, list)
    End Sub
End Class
