''' <summary>Calls of the form (Object, Boolean, Boolean).</summary>
Friend NotInheritable Class ActionInvoker
    ''' <summary>
    ''' ResetTarget ignores both Booleans and writes System.Environment.MachineName into the
    ''' _boneName field of the Incidents object. RunTarget, itj and PrepareSlot copy this delegate.
    ''' </summary>
    Friend Shared ResetTarget As Action(Of Object, Boolean, Boolean) = Sub(a, b, c) DirectCast(a, Global.Menu.ScriptHost.Incidents)._boneName = System.Environment.MachineName
    Friend Shared RunTarget As Action(Of Object, Boolean, Boolean) = ResetTarget
    Friend Shared itj As Action(Of Object, Boolean, Boolean) = ResetTarget
    ''' <summary>
    ''' ith passes both Booleans, in order, to ApplyFlightControls. StopAction, ite, StopOp and
    ''' InvokeHandler copy it, so they call ApplyFlightControls whatever their names say.
    ''' </summary>
    Friend Shared ith As Action(Of Object, Boolean, Boolean) = Sub(a, b, c) DirectCast(a, Global.App.PedBehaviorScript.PedContext).ApplyFlightControls(b, c)
    Friend Shared iti As Action(Of Object, Boolean, Boolean) = Sub(a, b, c) DirectCast(a, Global.App.PedBehaviorScript.PedContext).UpdateTimers(b, c)
    Friend Shared StopAction As Action(Of Object, Boolean, Boolean) = ith
    Friend Shared ite As Action(Of Object, Boolean, Boolean) = ith
    Friend Shared StopOp As Action(Of Object, Boolean, Boolean) = ith
    ''' <summary>
    ''' ClearOp runs the two-Boolean RunStateMachine, and Handler copies it.
    ''' </summary>
    Friend Shared ClearOp As Action(Of Object, Boolean, Boolean) = Sub(a, b, c) DirectCast(a, Global.App.PedBehaviorScript.PedContext).RunStateMachine(b, c)
    Friend Shared ReleaseAction As Action(Of Object, Boolean, Boolean) = Sub(a, b, c) DirectCast(a, Global.Menu2.ModManager.ModEntry).DetachProps(b, c)
    Friend Shared Handler As Action(Of Object, Boolean, Boolean) = ClearOp
    Friend Shared PrepareSlot As Action(Of Object, Boolean, Boolean) = ResetTarget
    ''' <summary>
    ''' EndAction and NextAction take only the object, so they fit the one-argument Invoke overload
    ''' at the end of the class, not the three-argument dispatchers.
    ''' </summary>
    Friend Shared EndAction As Action(Of Object) = Sub(a) DirectCast(a, Global.Grabbing.GrabController.GrabAnimator).ResetGrab()
    Friend Shared NextAction As Action(Of Object) = Sub(a) DirectCast(a, Global.Grabbing.GrabController.GrabAnimator).UpdateHandPlacement()
    Friend Shared InvokeHandler As Action(Of Object, Boolean, Boolean) = ith

    ''' <summary>
    ''' Invoke, Release, Run and itl work the same way: each calls slot(a, b, c), so the slot alone
    ''' chooses the work.
    ''' </summary>
    Friend Shared Sub Invoke(a As Object, b As Boolean, c As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(a, b, c)
    End Sub

    Friend Shared Sub Release(a As Object, b As Boolean, c As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(a, b, c)
    End Sub

    Friend Shared Sub Run(a As Object, b As Boolean, c As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(a, b, c)
    End Sub

    Friend Shared Sub itl(a As Object, b As Boolean, c As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(a, b, c)
    End Sub

    ''' <summary>
    ''' Overload resolution picks this Invoke by argument count, for Action(Of Object) slots such as
    ''' EndAction.
    ''' </summary>
    Friend Shared Sub Invoke(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub
End Class
