''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class Holder27
    ''' <summary>
    ''' Shared field initializers run in the order they are written, not by slot number, so this
    ''' listing order decides which fields already hold a value when a later initializer reads them.
    ''' </summary>
    Friend Shared Holder27Slot18 As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects.BodyHit).RunStateMachine()
    ''' <summary>
    ''' Slot19 casts to PedEntry, while Slot20 casts to BodyHit, even though both call a remove
    ''' method.
    ''' </summary>
    Friend Shared Holder27Slot19 As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects.PedEntry).remove()
    Friend Shared Holder27Slot20 As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects.BodyHit).remove()
    ''' <summary>
    ''' Slot08 expects the ApproachPedTask nested in PedContext.
    ''' </summary>
    Friend Shared Holder27Slot08 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.ApproachPedTask).Detonate()
    Friend Shared Holder27Slot01 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).SelectFirstVehicle()
    Friend Shared Holder27Slot09 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).ReleaseProp2()
    Friend Shared Holder27Slot12 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.ActiveState).RunFleeSequence()
    Friend Shared Holder27Slot04 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.AimTask).SpawnBloodSplatter()
    ''' <summary>
    ''' Slot05 copies the delegate already stored in Slot20 a few lines above; moving this line
    ''' above Slot20's would leave Slot05 as Nothing.
    ''' </summary>
    Friend Shared Holder27Slot05 As Action(Of Object) = Holder27Slot20
    ''' <summary>
    ''' Slot11 makes the same ApplyBlastEffects call as Holder12Slot13, but as a separate delegate
    ''' instance.
    ''' </summary>
    Friend Shared Holder27Slot11 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.ActivePedState).ApplyBlastEffects()
    ''' <summary>
    ''' Slot02, Slot03, Slot04 and Slot06 all cast to AimTask.
    ''' </summary>
    Friend Shared Holder27Slot02 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.AimTask).UpdateKnockdown()
    Friend Shared Holder27Slot03 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.AimTask).UpdateBleeding()
    Friend Shared Holder27Slot07 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.CoverTask).ShowEmote()
    Friend Shared Holder27Slot06 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.AimTask).UpdateGrab()

    ''' <summary>
    ''' Invoke only runs the slot on its argument; the caller must match the target's type to the
    ''' slot's cast.
    ''' </summary>
    Friend Shared Sub Invoke(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    ''' <summary>
    ''' InvokeSlot01 runs whichever slot it is given, exactly like Invoke.
    ''' </summary>
    Friend Shared Sub InvokeSlot01(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Sub Run(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Sub lsf(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub
End Class
