''' <summary>Calls of the form (Object, Boolean).</summary>
Friend NotInheritable Class Dispatcher
    ''' <summary>
    ''' Every lambda in this class casts a first, so an object of the wrong type throws
    ''' InvalidCastException before any method runs. Handler and DispatchHandler are copies of lcw.
    ''' </summary>
    Friend Shared lcw As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.Menu.ScriptHost.Incidents).RunSetup(b)
    ''' <summary>
    ''' Calls Halt(b) on a StateBase. Eleven fields, Secondary through FinishSource, copy this
    ''' delegate, so all of them halt a state.
    ''' </summary>
    Friend Shared Primary As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext.StateBase).Halt(b)
    ''' <summary>
    ''' OwnerFlag, ldi, ReleaseCall, Reaction and PedFlag have no copies; each reaches its target
    ''' only when passed directly as the slot.
    ''' </summary>
    Friend Shared OwnerFlag As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext.BlipTarget).ReleaseCarry(b)
    Friend Shared ldi As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.Game.Animation.RagdollData).Release(b)
    Friend Shared ReleaseCall As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Grabbing.GrabController.GrabController2).ReleaseWithRagdoll(b)
    Friend Shared Handler As Action(Of Object, Boolean) = lcw
    Friend Shared DispatchHandler As Action(Of Object, Boolean) = lcw
    Friend Shared Secondary As Action(Of Object, Boolean) = Primary
    Friend Shared EndSlot As Action(Of Object, Boolean) = Primary
    Friend Shared KeyOp As Action(Of Object, Boolean) = Primary
    Friend Shared SelfOp As Action(Of Object, Boolean) = Primary
    Friend Shared FlagA As Action(Of Object, Boolean) = Primary
    Friend Shared FlagB As Action(Of Object, Boolean) = Primary
    Friend Shared FlagC As Action(Of Object, Boolean) = Primary
    Friend Shared ldh As Action(Of Object, Boolean) = Primary
    Friend Shared Target As Action(Of Object, Boolean) = Primary
    Friend Shared ldd As Action(Of Object, Boolean) = Primary
    Friend Shared FinishSource As Action(Of Object, Boolean) = Primary
    Friend Shared Reaction As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext.ChaseBehavior).RunReaction(b)
    ''' <summary>
    ''' Sets the ped's BlockPermanentEvents property to b instead of calling a method.
    ''' </summary>
    Friend Shared PedFlag As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Ped).BlockPermanentEvents = b

    ''' <summary>
    ''' Dispatch, Finish, Invoke, Run, Send, Signal and ldj are seven identical forwarders; the slot
    ''' alone decides which cast and call above runs.
    ''' </summary>
    Friend Shared Sub Dispatch(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Finish(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Invoke(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Run(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Send(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Signal(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub ldj(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub
End Class
