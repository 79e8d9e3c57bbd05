''' <summary>Calls of the form (Object) As Boolean.</summary>
Friend NotInheritable Class ObjectChecks
    ''' <summary>
    ''' Each slot casts to its own type: most expect a GTA.Entity, others a Ped, Camera, ModEntry,
    ''' ScriptHost, Incidents, PedEffects, HotKey, PedBehaviorScript or ObjectHandle, and a mismatch
    ''' throws InvalidCastException.
    ''' </summary>
    Friend Shared GetStateCall As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).FreezePosition
    Friend Shared CheckCall As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsAlive
    Friend Shared iof As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu2.ModManager.ModEntry).PollInput()
    ''' <summary>
    ''' Key reads IsAttached; Target, IsAttachedOp, AttachedCall and CheckFn below copy it.
    ''' </summary>
    Friend Shared Key As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsAttached()
    Friend Shared IsVisible As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsVisible
    Friend Shared ion As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Camera).IsShaking
    ''' <summary>
    ''' CheckHandler needs a Ped, not just an Entity; iom and Op copy it.
    ''' </summary>
    Friend Shared CheckHandler As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Ped).CanRagdoll
    Friend Shared HasState As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).CanDismember()
    ''' <summary>
    ''' IsOpen reads ScriptHost.IsMultiSelect; IsHidden, Target04 and Target06 copy it, so all four
    ''' report the multi-select state.
    ''' </summary>
    Friend Shared IsOpen As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost).IsMultiSelect
    Friend Shared IsHidden As Func(Of Object, Boolean) = IsOpen
    ''' <summary>
    ''' Target01 ignores its argument and checks whether the player's character exists, so any
    ''' value, Nothing included, can be passed.
    ''' </summary>
    Friend Shared Target01 As Func(Of Object, Boolean) = Function(a) GTA.Entity.Exists(GTA.Game.Player.Character)
    ''' <summary>
    ''' Target02 and Target03 read the same HotKey and differ only in IsJustPressed against
    ''' IsPressed.
    ''' </summary>
    Friend Shared Target02 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.HotKey).IsJustPressed()
    Friend Shared Target03 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.HotKey).IsPressed()
    Friend Shared Target04 As Func(Of Object, Boolean) = IsOpen
    Friend Shared Target05 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript).IsCooldownElapsed()
    Friend Shared Target06 As Func(Of Object, Boolean) = IsOpen
    Friend Shared ValidOp As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsInvincible
    ''' <summary>
    ''' IsHumanCheck needs a Ped; IsPedRef and DefaultKey copy it.
    ''' </summary>
    Friend Shared IsHumanCheck As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Ped).IsHuman
    Friend Shared IsValidCheck As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Game.Animation.ObjectHandle).IsValid()
    Friend Shared StateAccessor As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).IsLimbAttached()
    Friend Shared ModelCheck As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects).CheckPedState()
    Friend Shared CheckSlot As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsOnScreen
    ''' <summary>
    ''' Copies such as this one are initialised after the field they copy; moved above it, they
    ''' would be Nothing.
    ''' </summary>
    Friend Shared Target As Func(Of Object, Boolean) = Key
    Friend Shared IsAttachedOp As Func(Of Object, Boolean) = Key
    Friend Shared AttachedCall As Func(Of Object, Boolean) = Key
    Friend Shared IsPedRef As Func(Of Object, Boolean) = IsHumanCheck
    Friend Shared iom As Func(Of Object, Boolean) = CheckHandler
    ''' <summary>
    ''' ValidAccessor and EntryCheck copy iof, so both call ModEntry.PollInput.
    ''' </summary>
    Friend Shared ValidAccessor As Func(Of Object, Boolean) = iof
    Friend Shared EntryCheck As Func(Of Object, Boolean) = iof
    Friend Shared Op As Func(Of Object, Boolean) = CheckHandler
    Friend Shared CheckFn As Func(Of Object, Boolean) = Key
    ''' <summary>
    ''' IsFrozen reads IsPersistent, while GetStateCall reads FreezePosition; ExistsTarget copies
    ''' IsFrozen and so also reports persistence.
    ''' </summary>
    Friend Shared IsFrozen As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsPersistent
    Friend Shared ExistsTarget As Func(Of Object, Boolean) = IsFrozen
    Friend Shared DefaultKey As Func(Of Object, Boolean) = IsHumanCheck
    ''' <summary>
    ''' CheckTarget copies IsVisible.
    ''' </summary>
    Friend Shared CheckTarget As Func(Of Object, Boolean) = IsVisible

    ''' <summary>
    ''' All eight methods from Check to iov return slot(a) unchanged; which property is read depends
    ''' only on the slot passed.
    ''' </summary>
    Friend Shared Function Check(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Exists(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function GetState(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function IsValid(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Run(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Test(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function iov(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function
End Class
