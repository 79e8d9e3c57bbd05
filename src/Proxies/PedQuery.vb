''' <summary>Calls of the form (Object) As Boolean: a Boolean state of a ped or entity, or of the grab controller and its carry handle.</summary>
Friend NotInheritable Class PedQuery
    ''' <summary>
    ''' Casts to GTA.Ped and reads IsRagdoll. An object that is not a Ped throws
    ''' InvalidCastException. Nothing passes the cast but then fails on the property read. Every
    ''' field below that is assigned NeedsCleanup holds this same delegate.
    ''' </summary>
    Friend Shared NeedsCleanup As Func(Of Object, Boolean) = Function(o) DirectCast(o, GTA.Ped).IsRagdoll
    ''' <summary>
    ''' Shared initializers run in textual order, so NeedsCleanup must stay above this line; if it
    ''' were moved below, _Check would capture Nothing. The value is copied once, so reassigning
    ''' NeedsCleanup later does not change _Check.
    ''' </summary>
    Private Shared _Check As Func(Of Object, Boolean) = NeedsCleanup
    ''' <summary>
    ''' Returns the stored delegate rather than calling it; the two-argument Check overload below is
    ''' the one that evaluates a slot.
    ''' </summary>
    Friend Shared Function Check() As Func(Of Object, Boolean)
        Return _Check
    End Function
    ''' <summary>
    ''' Each alias from here to TargetTest copies the ragdoll delegate at type initialization, so
    ''' any one of them can be reassigned without affecting the others.
    ''' </summary>
    Friend Shared CheckA As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared CheckC As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared CheckCall As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared CheckProc As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared CheckSlot As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared Slot1 As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared Target As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared TestHandler As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared Key As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared QuerySlot As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared RagdollOp As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared IsRagdoll As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared PlayerStateRef As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared jou As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared CheckSource As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared FirstStateFn As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared QueryOp As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared PrimaryCheck As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared SecondaryCheck As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared HitTest As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared MatchFunc As Func(Of Object, Boolean) = NeedsCleanup
    Friend Shared TargetTest As Func(Of Object, Boolean) = NeedsCleanup
    ''' <summary>
    ''' Casts to GTA.Entity rather than Ped, so FirstQuery and DeadCheck also accept vehicles and
    ''' props.
    ''' </summary>
    Friend Shared FirstQuery As Func(Of Object, Boolean) = Function(o) DirectCast(o, GTA.Entity).IsDead
    Friend Shared DeadCheck As Func(Of Object, Boolean) = FirstQuery
    Friend Shared Field As Func(Of Object, Boolean) = Function(o) DirectCast(o, GTA.Entity).IsAlive
    ''' <summary>
    ''' IsAttached is read through Entity, so StateFn and its copies jov, SecondQuery and Restrained
    ''' report whether the entity is attached to anything.
    ''' </summary>
    Friend Shared StateFn As Func(Of Object, Boolean) = Function(o) DirectCast(o, GTA.Entity).IsAttached()
    Friend Shared jov As Func(Of Object, Boolean) = StateFn
    Friend Shared SecondQuery As Func(Of Object, Boolean) = StateFn
    Friend Shared Restrained As Func(Of Object, Boolean) = StateFn
    Friend Shared GettingUpOp As Func(Of Object, Boolean) = Function(o) DirectCast(o, GTA.Ped).IsGettingUp
    Friend Shared SecondStateFn As Func(Of Object, Boolean) = GettingUpOp
    Friend Shared jox As Func(Of Object, Boolean) = GettingUpOp
    Friend Shared CheckB As Func(Of Object, Boolean) = GettingUpOp
    ''' <summary>
    ''' IsInVehicle is called with no vehicle argument, so it is true for whatever vehicle the ped
    ''' is in.
    ''' </summary>
    Friend Shared ThirdStateFn As Func(Of Object, Boolean) = Function(o) DirectCast(o, GTA.Ped).IsInVehicle()
    Friend Shared jpg As Func(Of Object, Boolean) = ThirdStateFn
    Friend Shared InAirOp As Func(Of Object, Boolean) = Function(o) DirectCast(o, GTA.Entity).IsInAir
    Friend Shared IsFleeing As Func(Of Object, Boolean) = Function(o) DirectCast(o, GTA.Ped).IsFleeing
    Friend Shared IsOnFoot As Func(Of Object, Boolean) = Function(o) DirectCast(o, GTA.Ped).IsOnFoot
    Friend Shared ExcludedRef As Func(Of Object, Boolean) = Function(o) DirectCast(o, GTA.Ped).IsInCombat
    ''' <summary>
    ''' Asks the game through the IS_ENTITY_A_PED native instead of a .NET type test; IsPed below is
    ''' the typed entry to this delegate.
    ''' </summary>
    Friend Shared IsPedOp As Func(Of Object, Boolean) = Function(o) GTA.Native.Function.Call(Of Boolean)(GTA.Native.Hash.IS_ENTITY_A_PED, DirectCast(o, GTA.Entity))
    ''' <summary>
    ''' From here on the object must be a Grabbing.GrabController, not a ped. Busy reads HasCharges,
    ''' while IsBusy and its copy ActiveReaction read HasActiveReaction.
    ''' </summary>
    Friend Shared Busy As Func(Of Object, Boolean) = Function(o) DirectCast(o, Grabbing.GrabController).HasCharges()
    Friend Shared IsBusy As Func(Of Object, Boolean) = Function(o) DirectCast(o, Grabbing.GrabController).HasActiveReaction()
    Friend Shared ActiveReaction As Func(Of Object, Boolean) = IsBusy
    Friend Shared Reset As Func(Of Object, Boolean) = Function(o) DirectCast(o, Grabbing.GrabController).IsReady()
    ' GrabController.2.vb: a new target is taken only by an idle controller (56.vb's pickup empties it first).
    Friend Shared jpj As Func(Of Object, Boolean) = Function(o) DirectCast(o, Grabbing.GrabController).IsIdle()
    Friend Shared jpm As Func(Of Object, Boolean) = Function(o) DirectCast(o, Grabbing.GrabController).IsWithinHitWindow()
    Friend Shared WithinHitWindow As Func(Of Object, Boolean) = jpm
    Friend Shared CooldownElapsed As Func(Of Object, Boolean) = Function(o) DirectCast(o, Grabbing.GrabController).HasCooldownElapsed()
    ''' <summary>
    ''' Casts to the nested GrabController.GrabController2 type and returns IsGrabbed, so InCombat,
    ''' jpk and CheckD take the carry handle. Passing the controller itself throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared InCombat As Func(Of Object, Boolean) = Function(o) DirectCast(o, Grabbing.GrabController.GrabController2).IsGrabbed()
    Friend Shared jpk As Func(Of Object, Boolean) = InCombat
    Friend Shared CheckD As Func(Of Object, Boolean) = InCombat

    ''' <summary>
    ''' Check, Has, Invoke, Matches, Query, Run, Test and jpn all just call slot(o) and return its
    ''' result. A slot that is Nothing throws NullReferenceException, and any cast error comes from
    ''' the slot chosen.
    ''' </summary>
    Friend Shared Function Check(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function Has(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function Invoke(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function Matches(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function Query(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function Run(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function Test(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    Friend Shared Function jpn(o As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(o)
    End Function

    ''' <summary>
    ''' Typed entry that always goes through IsPedOp, so reassigning IsPedOp changes what IsPed
    ''' reports.
    ''' </summary>
    Friend Shared Function IsPed(e As GTA.Entity) As Boolean
        Return IsPedOp(e)
    End Function
End Class
