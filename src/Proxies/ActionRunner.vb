''' <summary>Calls of the form (Object) As Boolean: the mod's own state tests (contexts, grab controllers, presets) and a few entity and ped tests.</summary>
Friend NotInheritable Class ActionRunner
    ''' <summary>
    ''' Each field is a shared, writable Func(Of Object, Boolean) slot. All casts here use
    ''' DirectCast, so the argument's runtime type must be the named class or derive from it, or
    ''' InvalidCastException is thrown. Nothing fails with NullReferenceException at the member
    ''' call.
    ''' </summary>
    Friend Shared ReadyCheck As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).HasValidEntities()
    ''' <summary>
    ''' Runner copies the ReadyCheck delegate at type setup, which works only because ReadyCheck is
    ''' declared above it.
    ''' </summary>
    Friend Shared Runner As Func(Of Object, Boolean) = ReadyCheck
    ''' <summary>
    ''' BusyCheck calls Entity.IsAttached.
    ''' </summary>
    Friend Shared BusyCheck As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, GTA.Entity).IsAttached()
    Friend Shared LockCheck As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).HasBlockingFlag()
    Friend Shared KeyCheck As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext.ChaseBehavior).IsWaitingForTargets()
    Friend Shared ZoneCheck As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext.ChaseBehavior).IsStaged()
    ''' <summary>
    ''' HandleCheck and Token both take a GrabController2; HandleCheck asks IsGrabbed and Token asks
    ''' HasStrongGrab.
    ''' </summary>
    Friend Shared HandleCheck As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, Grabbing.GrabController.GrabController2).IsGrabbed()
    Friend Shared Token As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, Grabbing.GrabController.GrabController2).HasStrongGrab()
    Friend Shared ActorCheck As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, Grabbing.GrabController.GrabAnimator).IsGrabStageAdvanced()
    Friend Shared kia As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).CheckApproach()
    Friend Shared kie As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).IsReadyToRefresh()
    Friend Shared kih As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).IsLowAltitude()
    ''' <summary>
    ''' RunFn copies kih (IsLowAltitude), and BusyDelegate and IsBusyHandle further down copy kia
    ''' (CheckApproach).
    ''' </summary>
    Friend Shared RunFn As Func(Of Object, Boolean) = kih
    Friend Shared kil As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).ShouldRetreat()
    Friend Shared BusyDelegate As Func(Of Object, Boolean) = kia
    ''' <summary>
    ''' Step is a Visual Basic keyword, so the field name needs brackets; the slot returns whatever
    ''' RunAnimationStep returns.
    ''' </summary>
    Friend Shared [Step] As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).RunAnimationStep()
    Friend Shared IsBusyHandle As Func(Of Object, Boolean) = kia
    ''' <summary>
    ''' SelfAction1 and SelfAction2 make the same calls as ActionCheck.ActiveOp and
    ''' ActionCheck.Handler but are separate delegates, so changing one class's slot leaves the
    ''' other's unchanged.
    ''' </summary>
    Friend Shared SelfAction1 As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).HasActiveEntry()
    Friend Shared SelfAction2 As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).HasHitTarget()
    Friend Shared RunCall As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).TryRagdoll()
    Friend Shared ActionA As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).IsRecentlyStarted()
    Friend Shared ActionB As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).IsRecentlyChanged()
    ''' <summary>
    ''' kif through kij and Op all take a GrabController. DataAction1, FirstAction, SecondAction,
    ''' RunningSlot and OwnerRunning copy kij (HasActiveReaction), and DataAction2 copies kig
    ''' (IsStageReady).
    ''' </summary>
    Friend Shared kif As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, Grabbing.GrabController).TryResolveTarget()
    Friend Shared kig As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, Grabbing.GrabController).IsStageReady()
    Friend Shared kii As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, Grabbing.GrabController).HasCharges()
    Friend Shared kij As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, Grabbing.GrabController).HasActiveReaction()
    Friend Shared DataAction1 As Func(Of Object, Boolean) = kij
    Friend Shared DataAction2 As Func(Of Object, Boolean) = kig
    Friend Shared FirstAction As Func(Of Object, Boolean) = kij
    Friend Shared SecondAction As Func(Of Object, Boolean) = kij
    Friend Shared RunningSlot As Func(Of Object, Boolean) = kij
    Friend Shared OwnerRunning As Func(Of Object, Boolean) = kij
    Friend Shared Op As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, Grabbing.GrabController).HasCooldownElapsed()
    ''' <summary>
    ''' kik and IsRunningOp read plain Ped properties (IsOnFoot and IsRunning) and need the argument
    ''' to be a GTA.Ped.
    ''' </summary>
    Friend Shared kik As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, GTA.Ped).IsOnFoot
    Friend Shared IsRunningOp As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, GTA.Ped).IsRunning
    ''' <summary>
    ''' khx is the only slot here that takes a ModEntry; it calls ShouldRender.
    ''' </summary>
    Friend Shared khx As Func(Of Object, Boolean) = Function(o As Object) DirectCast(o, Menu2.ModManager.ModEntry).ShouldRender()

    ''' <summary>
    ''' Check, Invoke, IsBusy, IsRunning, Run, Test and kin are interchangeable: each calls slot(o)
    ''' and returns the result. A Nothing slot throws NullReferenceException.
    ''' </summary>
    Friend Shared Function Check(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function Invoke(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function IsBusy(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function IsRunning(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function Run(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function Test(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function kin(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function
End Class
