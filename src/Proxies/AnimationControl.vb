''' <summary>Calls of the form (Object, Boolean).</summary>
Friend NotInheritable Class AnimationControl
    ''' <summary>
    ''' Target03 and TargetAction are separate lambdas that both call PedContext.remove.
    ''' </summary>
    Friend Shared Target03 As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext).remove(b)
    ''' <summary>
    ''' Target05 ignores the Boolean: it takes the host of an Entity2 and calls DrawDescriptions on
    ''' it.
    ''' </summary>
    Friend Shared Target05 As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.PedTracking.PedSystem.Entity2).GetHost().DrawDescriptions()
    ''' <summary>
    ''' Target01 and Target02 take the whole PedBehaviorScript, not a PedContext.
    ''' </summary>
    Friend Shared Target01 As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript).ReleaseAllGrabbed(b)
    Friend Shared Target02 As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript).PruneGrabbedEntries(b)
    ''' <summary>
    ''' FreezeOp calls PedContext.Release. It does not set FreezePosition; iqo does that.
    ''' </summary>
    Friend Shared FreezeOp As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext).Release(b)
    Friend Shared TargetAction As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext).remove(b)
    ''' <summary>
    ''' ToggleTarget and ApplySecond are separate lambdas that both set Ped.BlockPermanentEvents.
    ''' Target04, ira and ToggleRef copy ApplySecond only.
    ''' </summary>
    Friend Shared ToggleTarget As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Ped).BlockPermanentEvents = b
    Friend Shared Handler As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext).RunStateMachine(b)
    Friend Shared ScriptHandler As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript).ResetCarry(b)
    Friend Shared OverlayHandler As Action(Of Object, Boolean) = Sub(a, b) DirectCast(a, Global.Game.Animation.OverlayLayout).Draw(b)
    ''' <summary>
    ''' iqo sets FreezePosition. ApplyFirst, iqq, iqy, irb, Key, Freeze, Target, DisableHandler,
    ''' DetachOp, ToggleSlot, PrimaryToggle, PrimaryAccessor, PlayerAction and FreezeFlagFn copy it,
    ''' among others.
    ''' </summary>
    Friend Shared iqo As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Entity).FreezePosition = b
    Friend Shared ApplyFirst As Action(Of Object, Boolean) = iqo
    Friend Shared ApplySecond As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Ped).BlockPermanentEvents = b
    Friend Shared iqq As Action(Of Object, Boolean) = iqo
    Friend Shared iqy As Action(Of Object, Boolean) = iqo
    Friend Shared irb As Action(Of Object, Boolean) = iqo
    ''' <summary>
    ''' SetEnabledSlot sets Ped.CanRagdoll. EnableHandler, SetActiveCall, Token, ApplySlot,
    ''' SetEnabledHandler, SecondaryAccessor, SetStateHandle, OpA, OpB, Clear, SetStateHandler,
    ''' RagdollFlagFn and SetEnabledSecond copy it. Passing False to Clear, for one, sets CanRagdoll
    ''' to False rather than clearing anything.
    ''' </summary>
    Friend Shared SetEnabledSlot As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Ped).CanRagdoll = b
    Friend Shared Key As Action(Of Object, Boolean) = iqo
    Friend Shared Freeze As Action(Of Object, Boolean) = iqo
    ''' <summary>
    ''' Collision sets HasCollision and SecondaryToggle copies it, while CollisionOp further down
    ''' sets IsCollisionEnabled instead; these are separate slots.
    ''' </summary>
    Friend Shared Collision As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Entity).HasCollision = b
    Friend Shared Target As Action(Of Object, Boolean) = iqo
    Friend Shared EnableHandler As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared DisableHandler As Action(Of Object, Boolean) = iqo
    Friend Shared DetachOp As Action(Of Object, Boolean) = iqo
    Friend Shared ToggleSlot As Action(Of Object, Boolean) = iqo
    Friend Shared SetActiveCall As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared Target04 As Action(Of Object, Boolean) = ApplySecond
    Friend Shared PrimaryToggle As Action(Of Object, Boolean) = iqo
    Friend Shared SecondaryToggle As Action(Of Object, Boolean) = Collision
    ''' <summary>
    ''' InvincibleOp and ProofOp, its copy, set IsInvincible; AlertSystem.AlarmOp makes the same
    ''' assignment as a separate delegate.
    ''' </summary>
    Friend Shared InvincibleOp As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Entity).IsInvincible = b
    Friend Shared CollisionOp As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Entity).IsCollisionEnabled = b
    Friend Shared GravityOp As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Entity).HasGravity = b
    Friend Shared ProofOp As Action(Of Object, Boolean) = InvincibleOp
    Friend Shared Token As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared ira As Action(Of Object, Boolean) = ApplySecond
    Friend Shared ApplySlot As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared SetEnabledHandler As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared ToggleRef As Action(Of Object, Boolean) = ApplySecond
    Friend Shared PrimaryAccessor As Action(Of Object, Boolean) = iqo
    Friend Shared SecondaryAccessor As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared SetStateHandle As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared PlayerAction As Action(Of Object, Boolean) = iqo
    Friend Shared OpA As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared OpB As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared Clear As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared SetStateHandler As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared RagdollFlagFn As Action(Of Object, Boolean) = SetEnabledSlot
    Friend Shared FreezeFlagFn As Action(Of Object, Boolean) = iqo
    ' GrabController.vb/.3.vb: the held and thrown entity is kept (made persistent), not frozen: a frozen one takes no throw.
    Friend Shared Frozen As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Entity).IsPersistent = b
    ''' <summary>
    ''' SetTarget copies Frozen and so sets IsPersistent, not FreezePosition.
    ''' </summary>
    Friend Shared SetTarget As Action(Of Object, Boolean) = Frozen
    ''' <summary>
    ''' HeldState, ReleaseState and FrozenState copy iqo, not Frozen, so they set FreezePosition.
    ''' </summary>
    Friend Shared HeldState As Action(Of Object, Boolean) = iqo
    Friend Shared ReleaseState As Action(Of Object, Boolean) = iqo
    Friend Shared FrozenState As Action(Of Object, Boolean) = iqo
    ''' <summary>
    ''' SetEnabledFirst sets IsVisible, while SetEnabledSecond copies SetEnabledSlot and sets
    ''' CanRagdoll.
    ''' </summary>
    Friend Shared SetEnabledFirst As Action(Of Object, Boolean) = Sub(a, b) CType(a, GTA.Entity).IsVisible = b
    Friend Shared SetEnabledSecond As Action(Of Object, Boolean) = SetEnabledSlot

    ''' <summary>
    ''' Apply through irf each call slot(a, b) and nothing more. The slot passed decides the effect,
    ''' and a Nothing slot throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Apply(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Invoke(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Run(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    ''' <summary>
    ''' Set is a Visual Basic keyword, so the sub name needs brackets.
    ''' </summary>
    Friend Shared Sub [Set](a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub SetActive(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub SetBlocking(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub SetEnabled(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub SetFlag(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub SetState(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub Toggle(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    Friend Shared Sub irf(a As Object, b As Boolean, slot As Action(Of Object, Boolean))
        slot(a, b)
    End Sub

    ''' <summary>
    ''' Release takes no slot and reads the Target03 field at each call. Reassigning Target03
    ''' therefore changes what Release does, while TargetAction keeps the lambda it was built with.
    ''' </summary>
    Friend Shared Sub Release(a As Object, b As Boolean)
        Target03(a, b)
    End Sub
End Class
