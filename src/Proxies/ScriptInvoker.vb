''' <summary>Calls of the form (AttackState) with no result.</summary>
Friend NotInheritable Class ScriptInvoker
    ''' <summary>
    ''' StartOp sets the cooldown, FinishOp updates the state and Prepare updates tracking; each
    ''' calls a method on s directly, so a Nothing s raises NullReferenceException.
    ''' </summary>
    Friend Shared StartOp As Action(Of App.PedBehaviorScript.AttackState) = Sub(s) s.SetCooldown()
    Friend Shared FinishOp As Action(Of App.PedBehaviorScript.AttackState) = Sub(s) s.UpdateState()
    Friend Shared Prepare As Action(Of App.PedBehaviorScript.AttackState) = Sub(s) s.UpdateTracking()

    Friend Shared Sub Run(s As App.PedBehaviorScript.AttackState, slot As Action(Of App.PedBehaviorScript.AttackState))
        slot(s)
    End Sub
End Class
