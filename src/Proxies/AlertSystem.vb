''' <summary>Calls of the form (Object, Boolean).</summary>
Friend NotInheritable Class AlertSystem
    ''' <summary>
    ''' Each field is a shared, writable Action(Of Object, Boolean) slot. An alias copies its
    ''' source's delegate when the type is set up, so it must be declared below that source, and it
    ''' does not follow later reassignment of the source.
    ''' </summary>
    Friend Shared Handler As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.Menu.ScriptHost).UpdateSelection(b)
    ''' <summary>
    ''' kea and kdx are separate lambdas that both call ConvoyMember.RebuildRecords. SetAlertCall
    ''' copies kea only, so replacing kdx does not affect it.
    ''' </summary>
    Friend Shared kea As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.ConvoyMember).RebuildRecords(b)
    ''' <summary>
    ''' Key calls EntityHolder.Release. ToggleHandle, ApplyOp, SetSlot, FlagA, Target and Release
    ''' copy it, so they release an EntityHolder whatever their names say.
    ''' </summary>
    Friend Shared Key As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.Game.Animation.EntityHolder).Release(b)
    Friend Shared ked As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext).Release(b)
    ''' <summary>
    ''' ItemProxy calls StateBase.Halt, and RaiseOp, ZoneAlert, MapAlert and FlagC copy it.
    ''' </summary>
    Friend Shared ItemProxy As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext.StateBase).Halt(b)
    ''' <summary>
    ''' OwnerProxy copies ked, so it calls PedContext.Release.
    ''' </summary>
    Friend Shared OwnerProxy As Action(Of Object, Boolean) = ked
    ''' <summary>
    ''' kef and StateAlert are separate delegates for the one-Boolean RunStateMachine; the
    ''' two-Boolean form is ActionInvoker.ClearOp.
    ''' </summary>
    Friend Shared kef As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext).RunStateMachine(b)
    Friend Shared RaiseOp As Action(Of Object, Boolean) = ItemProxy
    Friend Shared SetAlertCall As Action(Of Object, Boolean) = kea
    Friend Shared ZoneAlert As Action(Of Object, Boolean) = ItemProxy
    Friend Shared MapAlert As Action(Of Object, Boolean) = ItemProxy
    Friend Shared NotifyOp As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.PedTracking.PedSystem.Crowds.CrowdController).UpdateCandidates(b)
    Friend Shared FlagC As Action(Of Object, Boolean) = ItemProxy
    ''' <summary>
    ''' FlagB and Token both call ReleaseWithRagdoll on a GrabController2 as separate lambdas, and
    ''' kdv copies Token.
    ''' </summary>
    Friend Shared FlagB As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.Grabbing.GrabController.GrabController2).ReleaseWithRagdoll(b)
    Friend Shared kdx As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.ConvoyMember).RebuildRecords(b)
    Friend Shared ToggleHandle As Action(Of Object, Boolean) = Key
    Friend Shared StateAlert As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext).RunStateMachine(b)
    Friend Shared Token As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.Grabbing.GrabController.GrabController2).ReleaseWithRagdoll(b)
    ''' <summary>
    ''' SetEnabledTarget calls PushAway and passes the Boolean through.
    ''' </summary>
    Friend Shared SetEnabledTarget As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.Grabbing.GrabController.GrabController2).PushAway(b)
    ''' <summary>
    ''' keb and AlarmOp set BlockPermanentEvents and IsInvincible straight from the Boolean.
    ''' </summary>
    Friend Shared keb As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Ped).BlockPermanentEvents = b
    Friend Shared ApplyOp As Action(Of Object, Boolean) = Key
    Friend Shared SetSlot As Action(Of Object, Boolean) = Key
    Friend Shared AlarmOp As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Entity).IsInvincible = b
    Friend Shared FlagA As Action(Of Object, Boolean) = Key
    Friend Shared Target As Action(Of Object, Boolean) = Key
    Friend Shared Release As Action(Of Object, Boolean) = Key
    Friend Shared kdv As Action(Of Object, Boolean) = Token

    ''' <summary>
    ''' Apply through ken are twelve subs that work identically: each calls slot(a, b), so the slot,
    ''' not the sub name, decides the effect. A Nothing slot throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Apply(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Invoke(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Notify(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Raise(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Send(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub SetActive(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub SetAlarm(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub SetAlert(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub SetEnabled(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Toggle(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Update(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub ken(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub
End Class
