''' <summary>Calls of the form (Object) As Boolean.</summary>
Friend NotInheritable Class Holder04
    ''' <summary>
    ''' Every slot DirectCasts the Object to the type it needs before calling, so passing the wrong
    ''' kind of object throws InvalidCastException; the slot chosen, not the argument, decides which
    ''' type is expected.
    ''' </summary>
    Friend Shared Holder04Slot19 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects).CheckPedState()
    ''' <summary>
    ''' Slots 02 to 05 read flags from a ModEntry, and 11, 13 and 14 from a PedContext; 12, 15 and
    ''' 16 read from types nested in PedContext.
    ''' </summary>
    Friend Shared Holder04Slot02 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu2.ModManager.ModEntry).IsDefaultTitle()
    Friend Shared Holder04Slot03 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu2.ModManager.ModEntry).ShouldRender()
    Friend Shared Holder04Slot04 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu2.ModManager.ModEntry).HasTitleFile()
    Friend Shared Holder04Slot05 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu2.ModManager.ModEntry).IsNotSeated()
    Friend Shared Holder04Slot14 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).IsAnimationFinished()
    ''' <summary>
    ''' Slot13 returns whatever PlayFallbackAnimation returns, and that method runs each time the
    ''' slot is evaluated.
    ''' </summary>
    Friend Shared Holder04Slot13 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).PlayFallbackAnimation()
    Friend Shared Holder04Slot12 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.ChaseBehavior).IsWaitingForTargets()
    Friend Shared Holder04Slot15 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.AimTask).CanSeeTarget()
    Friend Shared Holder04Slot11 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).HasValidEntities()
    Friend Shared Holder04Slot16 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext.BehaviorTimer).HasPhase()
    ''' <summary>
    ''' Slot20 shares Slot19's delegate and must stay below it, since shared fields initialize in
    ''' declaration order.
    ''' </summary>
    Friend Shared Holder04Slot20 As Func(Of Object, Boolean) = Holder04Slot19
    ''' <summary>
    ''' Slots 06 and 08 are separate lambdas that both call Incidents.Connect, and 07 and 09 both
    ''' call Initialize, so either number of a pair gives the same result.
    ''' </summary>
    Friend Shared Holder04Slot08 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).Connect()
    Friend Shared Holder04Slot09 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).Initialize()
    Friend Shared Holder04Slot06 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).Connect()
    Friend Shared Holder04Slot07 As Func(Of Object, Boolean) = Function(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).Initialize()

    ''' <summary>
    ''' The six functions below only run the slot on the argument and return its flag.
    ''' </summary>
    Friend Shared Function CallSlot(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Check(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function GetFlag(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Run(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function llq(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function
End Class
