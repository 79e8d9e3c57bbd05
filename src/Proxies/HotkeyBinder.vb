''' <summary>Calls of the form (Object, Integer).</summary>
Friend NotInheritable Class HotkeyBinder
    ''' <summary>
    ''' Casts the target to PedEffects and passes the integer to SetPedFlag; a target of any other
    ''' type throws InvalidCastException.
    ''' </summary>
    Friend Shared BindCall As Action(Of Object, Integer) = Sub(a, b) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects).SetPedFlag(b)
    ''' <summary>
    ''' Moves the given state object on with TransferTo, passing the integer as its argument.
    ''' </summary>
    Friend Shared iff As Action(Of Object, Integer) = Sub(a, b) DirectCast(a, Global.App.PedBehaviorScript.PedContext.StateBase).TransferTo(b)
    ''' <summary>
    ''' Shared fields initialize from top to bottom, so ifh captures whatever BindCall holds at this
    ''' point; assigning BindCall later leaves ifh unchanged.
    ''' </summary>
    Friend Shared ifh As Action(Of Object, Integer) = BindCall
    ''' <summary>
    ''' Writes the integer to the entity's Health; most fields below copy this delegate, including
    ''' SetAmmoOp, which therefore sets health too.
    ''' </summary>
    Friend Shared BindHandler As Action(Of Object, Integer) = Sub(a, b) CType(a, GTA.Entity).Health = b
    ''' <summary>
    ''' Writes the integer to the entity's Alpha; ifa, Reset, SetCall, Clear and the other copies of
    ''' ApplySecond do the same.
    ''' </summary>
    Friend Shared ApplySecond As Action(Of Object, Integer) = Sub(a, b) CType(a, GTA.Entity).Alpha = b
    Friend Shared ApplyFirst As Action(Of Object, Integer) = BindHandler
    Friend Shared ifa As Action(Of Object, Integer) = ApplySecond
    Friend Shared Target As Action(Of Object, Integer) = BindHandler
    ''' <summary>
    ''' Writes the integer to MaxHealth; PrimaryAction, Binder and FirstBinding copy it, so they
    ''' change the cap, not the current health.
    ''' </summary>
    Friend Shared iev As Action(Of Object, Integer) = Sub(a, b) CType(a, GTA.Entity).MaxHealth = b
    Friend Shared iew As Action(Of Object, Integer) = BindHandler
    Friend Shared PrimaryAction As Action(Of Object, Integer) = iev
    Friend Shared SecondaryAction As Action(Of Object, Integer) = BindHandler
    Friend Shared Key As Action(Of Object, Integer) = BindHandler
    Friend Shared Reset As Action(Of Object, Integer) = ApplySecond
    Friend Shared ApplyOp As Action(Of Object, Integer) = BindHandler
    Friend Shared InvokeProc As Action(Of Object, Integer) = iff
    Friend Shared HealthOp As Action(Of Object, Integer) = BindHandler
    Friend Shared Binder As Action(Of Object, Integer) = iev
    Friend Shared KeyBinder As Action(Of Object, Integer) = BindHandler
    Friend Shared ApplyFunc As Action(Of Object, Integer) = ApplySecond
    ''' <summary>
    ''' This is the only slot that casts to GTA.Script instead of GTA.Entity; it sets the script's
    ''' Interval, the wait between ticks.
    ''' </summary>
    Friend Shared Target01 As Action(Of Object, Integer) = Sub(a, b) CType(a, GTA.Script).Interval = b
    Friend Shared SetCall As Action(Of Object, Integer) = ApplySecond
    Friend Shared SetAmmoOp As Action(Of Object, Integer) = BindHandler
    Friend Shared InvokeSlot As Action(Of Object, Integer) = iff
    Friend Shared Slot1 As Action(Of Object, Integer) = iff
    Friend Shared FirstBinding As Action(Of Object, Integer) = iev
    Friend Shared SecondBinding As Action(Of Object, Integer) = BindHandler
    Friend Shared OpB As Action(Of Object, Integer) = BindHandler
    Friend Shared OpA As Action(Of Object, Integer) = BindHandler
    Friend Shared BindFn As Action(Of Object, Integer) = ApplySecond
    Friend Shared Clear As Action(Of Object, Integer) = ApplySecond
    Friend Shared BindSecond As Action(Of Object, Integer) = ApplySecond
    Friend Shared BindFirst As Action(Of Object, Integer) = BindHandler
    Friend Shared BindToken As Action(Of Object, Integer) = BindHandler

    ''' <summary>
    ''' Apply and the seven wrappers after it have the same body, which calls the passed slot with
    ''' (a, b); a slot of Nothing throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Apply(a As Object, b As Integer, slot As Action(Of Object, Integer))
        slot(a, b)
    End Sub

    Friend Shared Sub Bind(a As Object, b As Integer, slot As Action(Of Object, Integer))
        slot(a, b)
    End Sub

    Friend Shared Sub Invoke(a As Object, b As Integer, slot As Action(Of Object, Integer))
        slot(a, b)
    End Sub

    Friend Shared Sub Run(a As Object, b As Integer, slot As Action(Of Object, Integer))
        slot(a, b)
    End Sub

    Friend Shared Sub [Set](a As Object, b As Integer, slot As Action(Of Object, Integer))
        slot(a, b)
    End Sub

    ''' <summary>
    ''' SetAmmo does not choose a setter itself; what it changes depends entirely on the slot passed
    ''' in.
    ''' </summary>
    Friend Shared Sub SetAmmo(a As Object, b As Integer, slot As Action(Of Object, Integer))
        slot(a, b)
    End Sub

    Friend Shared Sub SetHealth(a As Object, b As Integer, slot As Action(Of Object, Integer))
        slot(a, b)
    End Sub

    Friend Shared Sub ifi(a As Object, b As Integer, slot As Action(Of Object, Integer))
        slot(a, b)
    End Sub
End Class
