''' <summary>Calls of the form (Object): a step of the character (also named Scheduler).</summary>
Friend NotInheritable Class ScriptBinder
    ''' <summary>
    ''' Every lambda here casts its argument to PedContext, except FirstProxy, which needs the
    ''' nested BehaviorTimer; a wrong object raises InvalidCastException.
    ''' </summary>
    Friend Shared UpdateDelegate As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).Update()
    Friend Shared CloseRangeDelegate As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).PlayAlertSequence()
    Friend Shared StartDelegate As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateProximity()
    ''' <summary>
    ''' kpc calls ResetPedTasks and is copied by ResetHandle, Reset, NextHandler and Runner, so all
    ''' four reset tasks whatever their names; they hold the delegate only because they are declared
    ''' after kpc.
    ''' </summary>
    Friend Shared kpc As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ResetPedTasks()
    Friend Shared ResetHandle As Action(Of Object) = kpc
    Friend Shared Reset As Action(Of Object) = kpc
    ''' <summary>
    ''' kpf and Halt copy StopHandle, so all three run StopEffects.
    ''' </summary>
    Friend Shared StopHandle As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).StopEffects()
    Friend Shared kpf As Action(Of Object) = StopHandle
    Friend Shared Halt As Action(Of Object) = StopHandle
    Friend Shared kpl As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).CopyAssignments()
    ''' <summary>
    ''' Clear copies kpm and so calls ClearVictim.
    ''' </summary>
    Friend Shared kpm As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ClearVictim()
    Friend Shared Clear As Action(Of Object) = kpm
    ''' <summary>
    ''' Casts to PedContext.BehaviorTimer, not PedContext: passing a context here raises
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared FirstProxy As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.BehaviorTimer).Stop()
    ''' <summary>
    ''' Calls ClearActions, the same method that ScriptCalls.Target06 runs.
    ''' </summary>
    Friend Shared SecondProxy As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ClearActions()
    Friend Shared kph As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyBehavior()
    Friend Shared NextHandler As Action(Of Object) = kpc
    Friend Shared kpg As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).CleanUp()
    Friend Shared kpt As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).RunReaction()
    Friend Shared kpu As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).RunCombatLogic()
    Friend Shared Runner As Action(Of Object) = kpc
    Friend Shared kpn As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyPedComponents()
    Friend Shared kpe As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyPedProps()
    Friend Shared kpo As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).DisplayPrompts()
    Friend Shared kpp As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateState3()
    ''' <summary>
    ''' Calls PedContext.ProcessNearbyPeds, not the Incidents.PedEffects method of the same name
    ''' that ScriptCalls.Target19 runs.
    ''' </summary>
    Friend Shared kpq As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ProcessNearbyPeds()
    Friend Shared kpr As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateFlightPose2()
    Friend Shared kps As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).StopFlightAnims()
    ''' <summary>
    ''' Yield, Attachment and EndHandler call ResetAnimation, RefreshEntries and StopPoseAnimations
    ''' respectively; their names do not describe those calls.
    ''' </summary>
    Friend Shared Yield As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ResetAnimation()
    Friend Shared Attachment As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).RefreshEntries()
    Friend Shared EndHandler As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).StopPoseAnimations()

    ''' <summary>
    ''' Invoke, kpv, Run and Attach are interchangeable: each calls slot on target once, and a
    ''' Nothing slot raises NullReferenceException.
    ''' </summary>
    Friend Shared Sub Invoke(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    Friend Shared Sub kpv(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    Friend Shared Sub Run(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    Friend Shared Sub Attach(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub
End Class
