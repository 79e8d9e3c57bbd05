''' <summary>Calls of the form (Object, Object) As Boolean.</summary>
Friend NotInheritable Class EntityFilter
    ''' <summary>
    ''' a must be a PedEffects (DirectCast), and b must be convertible to GTA.Entity (CType).
    ''' TrackedSlot and FlagA copy this delegate.
    ''' </summary>
    Friend Shared FilterCall As Func(Of Object, Object, Boolean) = Function(a, b) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects).HasTarget(CType(b, GTA.Entity))
    ''' <summary>
    ''' Unlike Slot further down, this delegate passes b to IsAttachedTo without a cast. Key is the
    ''' source copied by IsAttachedToOp, jmk, AttachedCheck, FlagC, MatchesSlot, IsAttachedHandle,
    ''' Target, AttachedFn and MatchCall.
    ''' </summary>
    Friend Shared Key As Func(Of Object, Object, Boolean) = Function(a, b) CType(a, GTA.Entity).IsAttachedTo(b)
    Friend Shared ExcludedCheck As Func(Of Object, Object, Boolean) = Function(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext).IsExcluded(CType(b, GTA.Entity))
    ''' <summary>
    ''' TouchingCheck and Slot both call IsTouching, but they are separate delegates, and Slot
    ''' converts b to GTA.Entity first. CheckSlot, IsTouchingFn, Op, Compare and ContactFn copy
    ''' TouchingCheck.
    ''' </summary>
    Friend Shared TouchingCheck As Func(Of Object, Object, Boolean) = Function(a, b) CType(a, GTA.Entity).IsTouching(b)
    ''' <summary>
    ''' An alias reads its source when it is initialized. Each source (ExcludedCheck, jmo,
    ''' FilterCall, Preferred, Key, TouchingCheck) must therefore stay declared above its copies.
    ''' </summary>
    Friend Shared ExcludedOp As Func(Of Object, Object, Boolean) = ExcludedCheck
    Friend Shared jmo As Func(Of Object, Object, Boolean) = Function(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext).HasEntry(CType(b, GTA.Entity))
    Friend Shared IsTrackedCall As Func(Of Object, Object, Boolean) = jmo
    Friend Shared SameCheck As Func(Of Object, Object, Boolean) = Function(a, b) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects).MatchesAnyHit(CType(b, GTA.Entity))
    ''' <summary>
    ''' TargetCheck is the only delegate here that tests b's type first. When b is not a Ped, or is
    ''' Nothing, AndAlso returns False without evaluating the right side, so a is never cast in that
    ''' case.
    ''' </summary>
    Friend Shared TargetCheck As Func(Of Object, Object, Boolean) = Function(a, b) TypeOf b Is GTA.Ped AndAlso DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects).IsTracked(DirectCast(b, GTA.Ped))
    ''' <summary>
    ''' PrimaryOp and SecondaryOp both need an AttackState as a; they differ only in which
    ''' AttackState method they call.
    ''' </summary>
    Friend Shared PrimaryOp As Func(Of Object, Object, Boolean) = Function(a, b) DirectCast(a, Global.App.PedBehaviorScript.AttackState).IsPedInNearbyVehicle(CType(b, GTA.Entity))
    Friend Shared SecondaryOp As Func(Of Object, Object, Boolean) = Function(a, b) DirectCast(a, Global.App.PedBehaviorScript.AttackState).IsTargetVisible(CType(b, GTA.Entity))
    Friend Shared FlagB As Func(Of Object, Object, Boolean) = Function(a, b) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects).HasHit(CType(b, GTA.Entity))
    Friend Shared TrackedSlot As Func(Of Object, Object, Boolean) = FilterCall
    ''' <summary>
    ''' DefaultKey, declared last, copies Preferred. It therefore calls
    ''' CrowdController.IsWithinRange rather than any of the entity-to-entity tests above.
    ''' </summary>
    Friend Shared Preferred As Func(Of Object, Object, Boolean) = Function(a, b) DirectCast(a, Global.PedTracking.PedSystem.Crowds.CrowdController).IsWithinRange(CType(b, GTA.Entity))
    Friend Shared Slot As Func(Of Object, Object, Boolean) = Function(a, b) CType(a, GTA.Entity).IsTouching(CType(b, GTA.Entity))
    Friend Shared IsAttachedToOp As Func(Of Object, Object, Boolean) = Key
    Friend Shared CheckSlot As Func(Of Object, Object, Boolean) = TouchingCheck
    Friend Shared jmk As Func(Of Object, Object, Boolean) = Key
    Friend Shared AttachedCheck As Func(Of Object, Object, Boolean) = Key
    Friend Shared FlagA As Func(Of Object, Object, Boolean) = FilterCall
    Friend Shared FlagC As Func(Of Object, Object, Boolean) = Key
    Friend Shared IsTouchingFn As Func(Of Object, Object, Boolean) = TouchingCheck
    Friend Shared MatchesSlot As Func(Of Object, Object, Boolean) = Key
    Friend Shared IsAttachedHandle As Func(Of Object, Object, Boolean) = Key
    Friend Shared Target As Func(Of Object, Object, Boolean) = Key
    Friend Shared Op As Func(Of Object, Object, Boolean) = TouchingCheck
    Friend Shared Compare As Func(Of Object, Object, Boolean) = TouchingCheck
    Friend Shared AttachedFn As Func(Of Object, Object, Boolean) = Key
    Friend Shared ContactFn As Func(Of Object, Object, Boolean) = TouchingCheck
    Friend Shared MatchCall As Func(Of Object, Object, Boolean) = Key
    Friend Shared DefaultKey As Func(Of Object, Object, Boolean) = Preferred

    ''' <summary>
    ''' All twelve functions return slot(a, b) unchanged, and the name does not choose the test:
    ''' IsExcluded(x, y, TouchingCheck) runs a touch test. For delegates that take an owner object
    ''' (PedEffects, PedContext, AttackState or CrowdController), the owner goes in a and the entity
    ''' in b.
    ''' </summary>
    Friend Shared Function Accept(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Apply(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Check(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Invoke(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function IsAttached(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function IsExcluded(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function IsTouching(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function IsTracked(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Match(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Matches(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Test(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function jmy(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function
End Class
