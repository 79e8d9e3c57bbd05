''' <summary>Calls of the form (Object) As Boolean.</summary>
Friend NotInheritable Class StateQuery
    ''' <summary>
    ''' Each of the one-argument fields casts to a specific type with DirectCast before calling a
    ''' query, so the slot must match the object's type or InvalidCastException is thrown.
    ''' </summary>
    Friend Shared ktv As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).Connect()
    Friend Shared ktw As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).Initialize()
    ''' <summary>
    ''' This one casts to PedContext; BusyOp, NeedsLift and SecondaryHandler call IsWithinCooldown
    ''' on AttackState instead.
    ''' </summary>
    Friend Shared kth As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).IsWithinCooldown()
    ''' <summary>
    ''' ReadyOp and PrimaryHandler are separate lambdas that make the same CanAttack call, not
    ''' copies of one delegate.
    ''' </summary>
    Friend Shared ReadyOp As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.AttackState).CanAttack()
    Friend Shared BusyOp As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.AttackState).IsWithinCooldown()
    Friend Shared NeedsLift As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.AttackState).IsWithinCooldown()
    ''' <summary>
    ''' Casts to the nested StateBase type and asks HasStage.
    ''' </summary>
    Friend Shared ReleaseQuery As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.StateBase).HasStage()
    Friend Shared PrimaryHandler As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.AttackState).CanAttack()
    Friend Shared SecondaryHandler As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.AttackState).IsWithinCooldown()
    Friend Shared Current As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController.GrabAnimator).EvaluateGrab()
    ''' <summary>
    ''' CBool converts whatever RunMenuTick returns, so a result that cannot become a Boolean throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared Evaluate As Func(Of Object, Boolean, Boolean, Boolean, Boolean) = Function(a, b, c, d) CBool(DirectCast(a, Global.Menu.ScriptHost.Incidents).RunMenuTick(b, c, d))
    ''' <summary>
    ''' Target01 and QuerySlot copy Evaluate at initialization and must stay below it.
    ''' </summary>
    Friend Shared Target01 As Func(Of Object, Boolean, Boolean, Boolean, Boolean) = Evaluate
    Friend Shared QuerySlot As Func(Of Object, Boolean, Boolean, Boolean, Boolean) = Evaluate

    ''' <summary>
    ''' Check, Invoke, Query and kua are identical one-argument forwarders.
    ''' </summary>
    Friend Shared Function Check(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Query(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function kua(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    ''' <summary>
    ''' This Query overload is chosen by its four-argument signature; Run does exactly the same.
    ''' </summary>
    Friend Shared Function Query(a As Object, b As Boolean, c As Boolean, d As Boolean, slot As Func(Of Object, Boolean, Boolean, Boolean, Boolean)) As Boolean
        Return slot(a, b, c, d)
    End Function

    Friend Shared Function Run(a As Object, b As Boolean, c As Boolean, d As Boolean, slot As Func(Of Object, Boolean, Boolean, Boolean, Boolean)) As Boolean
        Return slot(a, b, c, d)
    End Function
End Class
