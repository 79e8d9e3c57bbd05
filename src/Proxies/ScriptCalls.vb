''' <summary>Calls of the form (Object): the per-tick Subs that PedBehaviorScript.OnTick runs on itself and on its lists.</summary>
Friend NotInheritable Class ScriptCalls
    ' On the script itself: the three at the top of the tick are the three Subs of PBS.5, in their order.
    Friend Shared Target01 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript).UpdateSpawnLoop()
    Friend Shared Target02 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript).InitializeCachedObject()
    Friend Shared Target03 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript).ProcessTransformations()
    ''' <summary>
    ''' Target05, Target16 and Target17 also run on the script itself, but the numbers in the field
    ''' names do not follow declaration order, so call order cannot be read from them.
    ''' </summary>
    Friend Shared Target05 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript).ProcessPendingActions()
    Friend Shared Target16 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript).ManagePedGuards()
    Friend Shared Target17 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript).ProcessKeyInput()
    ' On the script's objects.
    Friend Shared Target04 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.InteractionModes).RunLoop()
    ''' <summary>
    ''' Target06 and Target07 both take a PedContext, Target08 and Target09 a ConvoyMember, and
    ''' Target13 and Target14 a SavedTarget; passing any other type raises InvalidCastException.
    ''' </summary>
    Friend Shared Target06 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.PedContext).ClearActions()
    Friend Shared Target07 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.PedContext).RunStateMachine()
    Friend Shared Target08 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.ConvoyMember).RunStateMachine()
    Friend Shared Target09 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.ConvoyMember).Run()
    Friend Shared Target10 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.GroupSlot).logic()
    ''' <summary>
    ''' Casts to the DecalEffect nested in PedContext, not to PedContext itself.
    ''' </summary>
    Friend Shared Target11 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.PedContext.DecalEffect).UpdateEffect()
    Friend Shared Target12 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.RouteWaypoint).logic()
    Friend Shared Target13 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.SavedTarget).logic()
    ''' <summary>
    ''' cleanup is a separate call from logic on the same SavedTarget, so a caller that needs both
    ''' must run Target13 and Target14 one after the other.
    ''' </summary>
    Friend Shared Target14 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.SavedTarget).cleanup()
    Friend Shared Target15 As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.LightPulse).DrawPulse()
    Friend Shared Target18 As Action(Of Object) = Sub(o) DirectCast(o, PedTracking.PedSystem.Crowds).UpdateMembers()
    ''' <summary>
    ''' Global makes Menu resolve from the root namespace rather than relative to this class's
    ''' namespace; this ProcessNearbyPeds belongs to Incidents.PedEffects, not PedContext.
    ''' </summary>
    Friend Shared Target19 As Action(Of Object) = Sub(o) DirectCast(o, Global.Menu.ScriptHost.Incidents.PedEffects).ProcessNearbyPeds()

    ''' <summary>
    ''' Run is the only invoker here: it calls slot on o once.
    ''' </summary>
    Friend Shared Sub Run(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub
End Class
