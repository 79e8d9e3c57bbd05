''' <summary>Calls of the form (Object) As Boolean: a condition of the character, one of its states, or an entity.</summary>
Friend NotInheritable Class ConditionChecker2
    ''' <summary>
    ''' Each delegate casts to the single type it needs, so a check must be paired with the matching
    ''' object. PedContext checks fail on a Ped, and each nested state, handler or task type is a
    ''' separate cast.
    ''' </summary>
    Friend Shared ReadyDelegate As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).IsLowAltitude()
    ''' <summary>
    ''' ActiveOp takes a StateBase, and AnchorCondition below holds this same delegate, so both test
    ''' HasStage.
    ''' </summary>
    Friend Shared ActiveOp As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext.StateBase).HasStage()
    Friend Shared AnchorCondition As Func(Of Object, Boolean) = ActiveOp
    ''' <summary>
    ''' BankOp, ValveOp, ZoneOp and MapOp each target a different nested type of PedContext, even
    ''' though BankOp and ValveOp both call a method named IsActive.
    ''' </summary>
    Friend Shared BankOp As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext.PedDamageHandler).IsActive()
    Friend Shared ValveOp As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext.ClimbTask).IsActive()
    Friend Shared ZoneOp As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext.ChaseBehavior).IsStaged()
    Friend Shared MapOp As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext.AimTask).IsTimerActive()
    Friend Shared kpx As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).IsRecentlyStarted()
    Friend Shared kpy As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).IsReadyToRefresh()
    Friend Shared SelfCheck1 As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).CanRetreat()
    Friend Shared SelfCheck2 As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).IsAdvanced()
    Friend Shared SelfCheck3 As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).CanAct()
    ''' <summary>
    ''' DataCheck is the only check here that expects a GrabController.
    ''' </summary>
    Friend Shared DataCheck As Func(Of Object, Boolean) = Function(c) DirectCast(c, Grabbing.GrabController).IsReady()
    ''' <summary>
    ''' kpz copies HandleCheck, so both call IsCarrying on a BlipTarget.
    ''' </summary>
    Friend Shared HandleCheck As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext.BlipTarget).IsCarrying()
    Friend Shared kpz As Func(Of Object, Boolean) = HandleCheck
    Friend Shared CheckA As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).ShouldRetreat()
    Friend Shared CheckC As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).AreWaypointsCleared()
    ''' <summary>
    ''' CheckB and CheckTarget read Ped members directly, with no PedContext involved.
    ''' </summary>
    Friend Shared CheckB As Func(Of Object, Boolean) = Function(p) DirectCast(p, GTA.Ped).IsRagdoll
    Friend Shared CheckTarget As Func(Of Object, Boolean) = Function(p) DirectCast(p, GTA.Ped).IsOnFoot
    ''' <summary>
    ''' Accepts any object whose type is or derives from GTA.Entity.
    ''' </summary>
    Friend Shared kqc As Func(Of Object, Boolean) = Function(e) DirectCast(e, GTA.Entity).IsAttached()
    Friend Shared ContextCheck As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).IsRecentlyChanged()
    ''' <summary>
    ''' kqb, declared next, holds this same IsInVehicle delegate.
    ''' </summary>
    Friend Shared PedCheck As Func(Of Object, Boolean) = Function(p) DirectCast(p, GTA.Ped).IsInVehicle()
    Friend Shared kqb As Func(Of Object, Boolean) = PedCheck
    Friend Shared BlockCondition As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).HasBlockingFlag()
    Friend Shared HoldCondition As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).HasActiveEntry()
    Friend Shared ScriptCondition As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).IsTargetValid()
    ''' <summary>
    ''' HasCollidedWithAnything and IsInAir are read on each invocation, so the answer reflects the
    ''' entity's state when the check runs.
    ''' </summary>
    Friend Shared CollisionCondition As Func(Of Object, Boolean) = Function(e) DirectCast(e, GTA.Entity).HasCollidedWithAnything
    Friend Shared ContactCondition As Func(Of Object, Boolean) = Function(e) DirectCast(e, GTA.Entity).IsInAir
    Friend Shared CheckFn As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).CheckApproach()
    Friend Shared kqa As Func(Of Object, Boolean) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).HasHitTarget()

    ''' <summary>
    ''' Check, kqq, Evaluate and Invoke are interchangeable: each returns slot(target) unchanged, so
    ''' the slot alone decides which condition is tested. A mismatched target type surfaces here as
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared Function Check(target As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(target)
    End Function

    Friend Shared Function kqq(target As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(target)
    End Function

    Friend Shared Function Evaluate(target As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(target)
    End Function

    Friend Shared Function Invoke(target As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(target)
    End Function
End Class
