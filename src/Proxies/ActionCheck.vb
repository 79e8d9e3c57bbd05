''' <summary>Calls of the form (Object) As Boolean.</summary>
Friend NotInheritable Class ActionCheck
    ''' <summary>
    ''' Every field is a shared, writable Func(Of Object, Boolean) slot that a caller passes to one
    ''' of the dispatch functions below. CheckCall casts with CType, so an argument that is not an
    ''' Entity throws InvalidCastException. Nothing throws NullReferenceException when IsAlive is
    ''' read.
    ''' </summary>
    Friend Shared CheckCall As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsAlive
    ''' <summary>
    ''' PlayerCheck reads IsRagdoll, not IsPlayer; the IsPlayer test is jeg.
    ''' </summary>
    Friend Shared PlayerCheck As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Ped).IsRagdoll
    ''' <summary>
    ''' Shared initializers run in declaration order, so an alias such as RagdollCheck must come
    ''' after the field it copies; placed above it, it would copy Nothing. The alias keeps the
    ''' delegate reference taken at type setup, so reassigning PlayerCheck later does not change
    ''' RagdollCheck.
    ''' </summary>
    Friend Shared RagdollCheck As Func(Of Object, Boolean) = PlayerCheck
    Friend Shared jeu As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController).IsEnabled
    Friend Shared jej As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Ped).IsInVehicle()
    Friend Shared jeb As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).CanRelease()
    Friend Shared Key As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsDead
    ''' <summary>
    ''' CheckProxy, CheckOp, DataCheck, CheckSlot2, CheckA, FirstCheck, CheckTarget, DataTest and
    ''' HeldCheck each build their own lambda calling GrabController.IsIdle. They are therefore
    ''' distinct delegates, and replacing one leaves the others unchanged. DirectCast throws
    ''' InvalidCastException for an argument whose runtime type is not a GrabController.
    ''' </summary>
    Friend Shared CheckProxy As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController).IsIdle()
    Friend Shared CheckOp As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController).IsIdle()
    Friend Shared jeg As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Ped).IsPlayer
    ''' <summary>
    ''' Target01 copies jeb, so it calls PedContext.CanRelease.
    ''' </summary>
    Friend Shared Target01 As Func(Of Object, Boolean) = jeb
    Friend Shared Target02 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript).HasArchiveHandle()
    ''' <summary>
    ''' MapCheck and MapTest both expect an AimTask; MapCheck asks IsTimerActive and MapTest asks
    ''' CanSeeTarget.
    ''' </summary>
    Friend Shared MapCheck As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.AimTask).IsTimerActive()
    Friend Shared DataCheck As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController).IsIdle()
    Friend Shared ExistsOp As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.PedWatcher).IsActive()
    Friend Shared ActiveOp As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).HasActiveEntry()
    Friend Shared CheckSlot2 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController).IsIdle()
    ''' <summary>
    ''' IsDisabled is the only slot here that accepts Nothing without throwing. It returns True for
    ''' Nothing and False for any other object, and it never casts.
    ''' </summary>
    Friend Shared IsDisabled As Func(Of Object, Boolean) = Function(a) Microsoft.VisualBasic.Information.IsNothing(a)
    Friend Shared IsHandled As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).HasBlockingFlag()
    ''' <summary>
    ''' This reads IsFinished from an AttackProfile, not from an entity.
    ''' </summary>
    Friend Shared IsFinished As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Game.Animation.AttackProfile).IsFinished
    Friend Shared CheckA As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController).IsIdle()
    Friend Shared FirstCheck As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController).IsIdle()
    Friend Shared CheckTarget As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController).IsIdle()
    Friend Shared MapTest As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.AimTask).CanSeeTarget()
    Friend Shared DataTest As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController).IsIdle()
    Friend Shared HeldCheck As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Grabbing.GrabController).IsIdle()
    Friend Shared Handler As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).HasHitTarget()
    Friend Shared Mode1 As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Ped).IsHuman
    ''' <summary>
    ''' From here down, every field copies an earlier one: CheckCall (IsAlive), Key (IsDead),
    ''' PlayerCheck (IsRagdoll), jej (IsInVehicle) or Mode1 (IsHuman). Go by the copied field, not
    ''' the alias name; IsVisible, for one, tests IsAlive.
    ''' </summary>
    Friend Shared PedCheck As Func(Of Object, Boolean) = PlayerCheck
    Friend Shared Target As Func(Of Object, Boolean) = CheckCall
    Friend Shared jee As Func(Of Object, Boolean) = CheckCall
    Friend Shared CheckActive As Func(Of Object, Boolean) = CheckCall
    Friend Shared CheckDone As Func(Of Object, Boolean) = CheckCall
    Friend Shared CheckProc As Func(Of Object, Boolean) = CheckCall
    Friend Shared CheckSlot As Func(Of Object, Boolean) = CheckCall
    Friend Shared BusyOp As Func(Of Object, Boolean) = Key
    Friend Shared CheckFunc As Func(Of Object, Boolean) = CheckCall
    Friend Shared Target03 As Func(Of Object, Boolean) = CheckCall
    ''' <summary>
    ''' DeadOp copies Key and so reads Entity.IsDead; the IsDead function at the end of the class
    ''' calls it.
    ''' </summary>
    Friend Shared DeadOp As Func(Of Object, Boolean) = Key
    Friend Shared AliveOp As Func(Of Object, Boolean) = CheckCall
    Friend Shared IsBusyHandler As Func(Of Object, Boolean) = CheckCall
    Friend Shared Token As Func(Of Object, Boolean) = Key
    Friend Shared CheckFn As Func(Of Object, Boolean) = PlayerCheck
    Friend Shared CheckSlot1 As Func(Of Object, Boolean) = Key
    Friend Shared AliveRef As Func(Of Object, Boolean) = CheckCall
    Friend Shared ExcludedRef As Func(Of Object, Boolean) = jej
    Friend Shared IsVisible As Func(Of Object, Boolean) = CheckCall
    Friend Shared CheckHandle As Func(Of Object, Boolean) = CheckCall
    Friend Shared Slot1 As Func(Of Object, Boolean) = CheckCall
    Friend Shared IsPlaying As Func(Of Object, Boolean) = CheckCall
    Friend Shared SecondCheck As Func(Of Object, Boolean) = CheckCall
    Friend Shared BusyCheck As Func(Of Object, Boolean) = PlayerCheck
    Friend Shared BlockCheck As Func(Of Object, Boolean) = jej
    Friend Shared ReadyCheck As Func(Of Object, Boolean) = CheckCall
    Friend Shared CheckHandler As Func(Of Object, Boolean) = CheckCall
    Friend Shared Op As Func(Of Object, Boolean) = CheckCall
    Friend Shared IsActive As Func(Of Object, Boolean) = Key
    Friend Shared jed As Func(Of Object, Boolean) = PlayerCheck
    Friend Shared TestCall As Func(Of Object, Boolean) = CheckCall
    ''' <summary>
    ''' Default is a Visual Basic keyword, so the field name needs brackets.
    ''' </summary>
    Friend Shared [Default] As Func(Of Object, Boolean) = CheckCall
    Friend Shared Allowed As Func(Of Object, Boolean) = Mode1
    Friend Shared Slot As Func(Of Object, Boolean) = CheckCall
    Friend Shared DefaultKey As Func(Of Object, Boolean) = Mode1
    Friend Shared IsBusyTarget As Func(Of Object, Boolean) = CheckCall

    ''' <summary>
    ''' Check, Invoke, IsBlocked, IsBusy, Passes, Run, Test and jev all do the same thing: they call
    ''' slot with a and return its result. The method name selects nothing, and a slot of Nothing
    ''' throws NullReferenceException.
    ''' </summary>
    Friend Shared Function Check(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function IsBlocked(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function IsBusy(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Passes(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Run(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Test(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function jev(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    ''' <summary>
    ''' IsDead reads the DeadOp field at each call, so reassigning DeadOp changes its result, while
    ''' reassigning Key after type setup does not. Example: IsDead(ped) runs DeadOp, whose delegate
    ''' is Key's lambda, and returns CType(ped, Entity).IsDead.
    ''' </summary>
    Friend Shared Function IsDead(a As Object) As Boolean
        Return DeadOp(a)
    End Function
End Class
