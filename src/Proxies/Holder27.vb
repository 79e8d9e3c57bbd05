''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class Holder27
    Friend Shared Holder27Slot18 As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects.BodyHit).RunStateMachine()
    Friend Shared Holder27Slot19 As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects.PedEntry).remove()
    Friend Shared Holder27Slot20 As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects.BodyHit).remove()
    Friend Shared Holder27Slot08 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.ApproachPedTask).Detonate()
    Friend Shared Holder27Slot01 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).SelectFirstVehicle()
    ' Target not worked out yet: l own: unknown PedContext Sub()
    Friend Shared Holder27Slot09 As Action(Of Object)
    ' Target not worked out yet: m own: ActiveState.RunFleeSequence() (guess)
    Friend Shared Holder27Slot12 As Action(Of Object)
    ' Target not worked out yet: l own: AimTask.SpawnBloodSplatter() (guess: only other parameterless Private Sub with no caller)
    Friend Shared Holder27Slot04 As Action(Of Object)
    ' Target not worked out yet: m own: BoneAttachment.remove (7:190)
    Friend Shared Holder27Slot05 As Action(Of Object)
    Friend Shared Holder27Slot11 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.ActivePedState).ApplyBlastEffects()
    Friend Shared Holder27Slot02 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.AimTask).UpdateKnockdown()
    Friend Shared Holder27Slot03 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.AimTask).UpdateBleeding()
    ' Target not worked out yet: m own: CoverTask.ShowEmote() (parallel to ActiveState Halt->Slot12)
    Friend Shared Holder27Slot07 As Action(Of Object)
    ' Target not worked out yet: l own: AimTask Sub() run every frame below level 7 (guess UpdateGrab)
    Friend Shared Holder27Slot06 As Action(Of Object)

    Friend Shared Sub Invoke(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub InvokeSlot01(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Run(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub lsf(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub
End Class
