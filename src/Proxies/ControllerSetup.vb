''' <summary>Calls of the form (Object): a Sub() of the grab controller, its carry handle or its grab animator.</summary>
Friend NotInheritable Class ControllerSetup
    ''' <summary>
    ''' Each delegate calls one parameterless Sub. The first group expects a GrabController,
    ''' HandleSetup, StepF and Reset expect its nested GrabController2, and the last group expects a
    ''' GrabAnimator, so the slot must match the object passed.
    ''' </summary>
    Friend Shared Begin As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).ProcessMission()
    Friend Shared Pose As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).UpdateBalance()
    Friend Shared PropSetup As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).UpdateState2()
    Friend Shared Finish As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).UpdatePedBehavior()
    ''' <summary>
    ''' SetupFn, SetupHandler and kgb copy SetupCall, so all four run ApplyHold.
    ''' </summary>
    Friend Shared SetupCall As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).ApplyHold()
    Friend Shared SetupFn As Action(Of Object) = SetupCall
    Friend Shared SetupHandler As Action(Of Object) = SetupCall
    ''' <summary>
    ''' StepA copies kga (ResetDefaults) and StepB below copies kgd (RunSequence). Each copy is
    ''' taken as initialisers run in declaration order, so the source must be declared first.
    ''' </summary>
    Friend Shared kga As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).ResetDefaults()
    Friend Shared StepA As Action(Of Object) = kga
    Friend Shared Refresh As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).PlayAndReset()
    Friend Shared EndTarget As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).ResetAnimations()
    Friend Shared Alert As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).PlayAnimation()
    Friend Shared kgb As Action(Of Object) = SetupCall
    Friend Shared StepC As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).UpdateAnimation()
    Friend Shared StartTarget As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).ApplyRagdoll()
    Friend Shared kgd As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).RunSequence()
    Friend Shared StepB As Action(Of Object) = kgd
    Friend Shared StepD As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).PlayPedAnimation()
    Friend Shared StepE As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).ApplyAnimation()
    Friend Shared HandleSetup As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabController2).UpdateGrabState()
    Friend Shared StepF As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabController2).carry()
    ''' <summary>
    ''' Whatever its name, Reset runs ShowPromptMessage on a GrabController2.
    ''' </summary>
    Friend Shared Reset As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabController2).ShowPromptMessage()
    Friend Shared ActorSetup As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabAnimator).ProcessGrabFrame()
    ''' <summary>
    ''' StopTarget copies Attach, so both call ResetGrab on a GrabAnimator; likewise, kgc copies
    ''' StepG.
    ''' </summary>
    Friend Shared Attach As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabAnimator).ResetGrab()
    Friend Shared StopTarget As Action(Of Object) = Attach
    Friend Shared StepG As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabAnimator).UpdateGrabState()
    Friend Shared kgc As Action(Of Object) = StepG
    Friend Shared StepH As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabAnimator).UpdateHandPlacement()

    ''' <summary>
    ''' Apply, Run, Setup and kgo are interchangeable: each invokes slot once on o and adds nothing,
    ''' so the order of steps is left to the caller.
    ''' </summary>
    Friend Shared Sub Apply(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Run(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Setup(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub kgo(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub
End Class
