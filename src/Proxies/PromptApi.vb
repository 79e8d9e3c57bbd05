''' <summary>Calls of the form (Object): a parameterless Sub of the mod's own classes, run on the object given.</summary>
Friend NotInheritable Class PromptApi
    ''' <summary>
    ''' Every delegate here casts its argument to one concrete type before calling a parameterless
    ''' Sub on it. krq through ksd expect a PedContext, and an object of another type throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared krq As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).SpawnEffects2()
    Friend Shared krr As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).StopAnimation()
    Friend Shared Display As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateAnimation()
    Friend Shared FinishHandle As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).ResetAnimation()
    Friend Shared SecondAction As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyVisionModeEffects()
    ''' <summary>
    ''' ShowFn copies SecondAction at initialization, so both call ApplyVisionModeEffects.
    ''' ResetCall, ActionD and ksg are copies in the same way.
    ''' </summary>
    Friend Shared ShowFn As Action(Of Object) = SecondAction
    Friend Shared FirstAction As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).ScanNearbyEntities()
    Friend Shared SelectPrompt As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).RefreshSelection()
    Friend Shared ResetCall As Action(Of Object) = SelectPrompt
    Friend Shared ActionA As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateState3()
    Friend Shared ActionD As Action(Of Object) = ActionA
    Friend Shared ActionB As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).StopStageAnimation()
    Friend Shared ksg As Action(Of Object) = ActionB
    ''' <summary>
    ''' ActionC runs PedContext.CleanUp; no other delegate here copies it.
    ''' </summary>
    Friend Shared ActionC As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).CleanUp()
    Friend Shared ksf As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).PlayIdleAnimation()
    Friend Shared ksd As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).RunAimingSequence()
    ''' <summary>
    ''' ZonePrompt and MapPrompt take the nested ChaseBehavior and AimTask objects, not the
    ''' PedContext that holds them.
    ''' </summary>
    Friend Shared ZonePrompt As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext.ChaseBehavior).ResetState()
    Friend Shared MapPrompt As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext.AimTask).ResetCooldown()
    ''' <summary>
    ''' FirstOp, SecondOp and Handler take an AttackState instead.
    ''' </summary>
    Friend Shared FirstOp As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.AttackState).remove()
    Friend Shared SecondOp As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.AttackState).UpdateTracking()
    Friend Shared Handler As Action(Of Object) = Sub(c As Object) DirectCast(c, App.PedBehaviorScript.AttackState).BuildAttackList()
    ''' <summary>The call in AttackState's constructor names no slot: the spawned preset's colours are applied.</summary>
    Friend Shared AnnounceSlot As Action(Of Object) = Sub(c As Object) DirectCast(c, Menu2.ModManager.ModEntry).ApplyColors()

    ''' <summary>
    ''' ksk, Show, Finish, Invoke, Reset and Run are interchangeable: each only calls slot(c), so
    ''' the chosen slot decides which Sub runs and what type c must be.
    ''' </summary>
    Friend Shared Sub ksk(c As Object, slot As Action(Of Object))
        slot(c)
    End Sub

    Friend Shared Sub Show(c As Object, slot As Action(Of Object))
        slot(c)
    End Sub

    Friend Shared Sub Finish(c As Object, slot As Action(Of Object))
        slot(c)
    End Sub

    Friend Shared Sub Invoke(c As Object, slot As Action(Of Object))
        slot(c)
    End Sub

    Friend Shared Sub Reset(c As Object, slot As Action(Of Object))
        slot(c)
    End Sub

    Friend Shared Sub Run(c As Object, slot As Action(Of Object))
        slot(c)
    End Sub

    ''' <summary>
    ''' Unlike the methods above, Announce takes no slot and always goes through AnnounceSlot, so c
    ''' must be a ModManager.ModEntry. Reassigning AnnounceSlot changes what every Announce call
    ''' does.
    ''' </summary>
    Friend Shared Sub Announce(c As Object)
        AnnounceSlot(c)
    End Sub
End Class
