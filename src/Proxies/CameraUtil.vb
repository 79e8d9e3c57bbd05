''' <summary>Calls of the form (Object): one step of the character's per-tick work.</summary>
Friend NotInheritable Class CameraUtil
    ''' <summary>
    ''' Each delegate in this block casts its argument with DirectCast and calls one parameterless
    ''' member. Most expect a PedContext, but koe expects a Beacon, kok a BlipTarget and kof a
    ''' GrabController; a mismatched object throws InvalidCastException.
    ''' </summary>
    Friend Shared koa As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateState()
    Friend Shared kob As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyPedVariation()
    Friend Shared koc As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).RunPursuit()
    Friend Shared kod As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).Tick()
    Friend Shared koe As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.Beacon).Update()
    Friend Shared kof As Action(Of Object) = Sub(c) DirectCast(c, Grabbing.GrabController).UpdateState()
    Friend Shared kog As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).DetonateBlast()
    Friend Shared koh As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).SpawnEffects()
    Friend Shared koi As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateFlightPose()
    Friend Shared koj As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdatePose()
    Friend Shared kok As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext.BlipTarget).RunStateMachine()
    Friend Shared kol As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateAgent()
    Friend Shared kom As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ProcessTimedChecks()
    Friend Shared kon As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateHandles()
    Friend Shared koo As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyBoneEffects()
    Friend Shared kop As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateState2()
    Friend Shared koq As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).OnIdle()
    Friend Shared kor As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).RunMainLoop()
    ''' <summary>
    ''' ApplyFn copies kot when the class initializes, so both run Reset until one of them is
    ''' reassigned.
    ''' </summary>
    Friend Shared kot As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).Reset()
    Friend Shared ApplyFn As Action(Of Object) = kot
    ''' <summary>
    ''' FirstProxy and SecondProxy call two different release members, so they are not
    ''' interchangeable even though their names pair up.
    ''' </summary>
    Friend Shared FirstProxy As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ReleaseProp()
    Friend Shared SecondProxy As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ReleaseProp2()
    ''' <summary>
    ''' Despite its name, this field calls ResetAnimation, not the Reset member that kot and ApplyFn
    ''' call.
    ''' </summary>
    Friend Shared Reset As Action(Of Object) = Sub(c) DirectCast(c, App.PedBehaviorScript.PedContext).ResetAnimation()

    ''' <summary>
    ''' kou, Run, Invoke and Apply are four identical forwarders, and none of them picks a delegate
    ''' itself. The caller decides which step runs by passing one of the fields above as slot; a
    ''' Nothing slot throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub kou(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    Friend Shared Sub Run(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    Friend Shared Sub Invoke(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub

    Friend Shared Sub Apply(target As Object, slot As Action(Of Object))
        slot(target)
    End Sub
End Class
