''' <summary>Calls of the form (Object): a step of the character, its states or its effects.</summary>
Friend NotInheritable Class ControlUtil
    ''' <summary>
    ''' Every delegate is a one-step Sub that casts its argument and calls one parameterless method.
    ''' Most expect a PedContext, but several need a nested PedContext type, a PedRecord2, a
    ''' ConvoyMember, a PedSettings, an AttackProfile or a GrabController; the wrong object throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared kmo As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.PedWatcher).RunSequence()
    Friend Shared kmp As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyDecalEffects()
    Friend Shared kmq As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateSteering()
    Friend Shared kmr As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).RefreshPedState()
    Friend Shared kms As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).RunStateMachine2()
    Friend Shared kmg As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ScanNearbyEntities()
    Friend Shared kmu As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyDetachment()
    Friend Shared kml As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyEffects()
    ''' <summary>
    ''' kmt ticks a BehaviorTimer nested in PedContext, so the timer object itself must be passed,
    ''' not its owning context.
    ''' </summary>
    Friend Shared kmt As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.BehaviorTimer).Tick()
    ''' <summary>
    ''' Initialize takes a Game.Animation.AttackProfile, not a character context.
    ''' </summary>
    Friend Shared Initialize As Action(Of Object) = Sub(c) DirectCast(c, Game.Animation.AttackProfile).Initialize()
    Friend Shared Release As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ReleaseHandles()
    ''' <summary>
    ''' Dispose calls the controller's remove method, not IDisposable.Dispose.
    ''' </summary>
    Friend Shared Dispose As Action(Of Object) = Sub(c) DirectCast(c, Grabbing.GrabController).remove()
    ''' <summary>
    ''' FirstStep, SecondStep and ThirdStep name three separate PedContext refreshes; nothing here
    ''' enforces running them in that order.
    ''' </summary>
    Friend Shared FirstStep As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).RefreshComponents()
    Friend Shared SecondStep As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).RefreshEntries()
    Friend Shared ThirdStep As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).CollectBoundKeys()
    Friend Shared ConfigCall As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedSettings).ReloadTable()
    Friend Shared ContextCall As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateGuardPosition()
    ''' <summary>
    ''' kmb, kmd and RecordHandle act on a PedRecord2, and ParticleHandle on its nested
    ''' InstanceHolder, so none of them accepts a PedContext.
    ''' </summary>
    Friend Shared kmb As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedRecord2).UpdateStage()
    Friend Shared kmc As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.ConvoyMember).UpdateWounds()
    Friend Shared kmd As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedRecord2).SpawnSplatter()
    Friend Shared RecordHandle As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedRecord2).Start()
    Friend Shared ParticleHandle As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedRecord2.InstanceHolder).UpdateParticle()
    Friend Shared ActionA As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).StopFlightAnims()
    Friend Shared Update As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).StampUpdate()
    Friend Shared Reset As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ResetPedTask()

    ''' <summary>
    ''' kmv, Invoke, Run and Apply all call slot once with target and add no checks, so the slot's
    ''' own cast decides which objects are valid.
    ''' </summary>
    Friend Shared Sub kmv(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    Friend Shared Sub Invoke(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    Friend Shared Sub Run(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    Friend Shared Sub Apply(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub
End Class
