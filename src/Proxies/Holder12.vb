''' <summary>Calls of the form (Object): a step of a state, a bystander visit or an effect.</summary>
Friend NotInheritable Class Holder12
    ''' <summary>
    ''' Every slot casts its argument with DirectCast before calling, so an object of the wrong type
    ''' throws InvalidCastException at call time, and a Nothing argument fails on the call itself
    ''' with NullReferenceException.
    ''' </summary>
    Friend Shared Holder12Slot02 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.InteractionModes.InteractionController).ApplyInteractionEffects()
    Friend Shared Holder12Slot03 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.InteractionModes.InteractionController).ClearBlipAndStop()
    ''' <summary>
    ''' The slots are plain Shared fields, not ReadOnly, so code that assigns a new delegate here
    ''' changes what every caller passing this field runs.
    ''' </summary>
    Friend Shared Holder12Slot04 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.InteractionModes.InteractionController).ProcessStages()
    Friend Shared Holder12Slot05 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.InteractionModes.InteractionController).RunInteractionLoop()
    ''' <summary>
    ''' Slot06 expects the nested BehaviorTimer rather than the context itself, while Slot07,
    ''' Slot09, Slot10 and Slot11 expect the PedContext.
    ''' </summary>
    Friend Shared Holder12Slot06 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.BehaviorTimer).Stop()
    Friend Shared Holder12Slot07 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).StopAnimation()
    Friend Shared Holder12Slot08 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.PedWatcher).RunSequence2()
    Friend Shared Holder12Slot09 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).Detach()
    Friend Shared Holder12Slot10 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ResetAnimation()
    Friend Shared Holder12Slot11 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ResetPedTasks()
    ''' <summary>
    ''' Slot12 and Slot15 both call a StopEffects, but on different types, so passing the wrong one
    ''' of the two for a target fails the cast.
    ''' </summary>
    Friend Shared Holder12Slot12 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.PedDamageHandler).StopEffects()
    Friend Shared Holder12Slot13 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.ActivePedState).ApplyBlastEffects()
    Friend Shared Holder12Slot14 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.DecalEffect).SpawnEffect()
    Friend Shared Holder12Slot15 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.DecalEffect).StopEffects()
    Friend Shared Holder12Slot16 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.BlipTarget).UpdateHandPosition()
    Friend Shared Holder12Slot17 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.BlipTarget).RunCarryLoop()
    ''' <summary>
    ''' Slot18 calls BaseUpdateTarget on StateBase, so an instance of any type derived from
    ''' StateBase passes the cast.
    ''' </summary>
    Friend Shared Holder12Slot18 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.StateBase).BaseUpdateTarget()
    Friend Shared Holder12Slot19 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.ChaseBehavior).ApplyReactions()
    Friend Shared Holder12Slot20 As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.ChaseBehavior).ProcessRagdollRecovery()

    ''' <summary>
    ''' Invoke only runs the given slot on target, so the caller must pair each target with a slot
    ''' whose cast matches its type; a Nothing slot throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Invoke(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    ''' <summary>
    ''' lqh behaves exactly like Invoke.
    ''' </summary>
    Friend Shared Sub lqh(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    ''' <summary>
    ''' Run behaves exactly like Invoke.
    ''' </summary>
    Friend Shared Sub Run(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    ''' <summary>
    ''' InvokeSlot07 runs whichever slot it is given, not only Slot07.
    ''' </summary>
    Friend Shared Sub InvokeSlot07(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub
End Class
