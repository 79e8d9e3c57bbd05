''' <summary>Calls of the form (PedContext, Entity, Double) As Boolean: PedContext.IsNearTarget.</summary>
Friend NotInheritable Class NativeVisibility
    ''' <summary>
    ''' c must be a PedContext and other a GTA.Entity, each cast with DirectCast, so swapping them
    ''' or passing a non-entity throws InvalidCastException before IsNearTarget runs; maxDistance
    ''' passes through unchanged.
    ''' </summary>
    Friend Shared krh As Func(Of Object, Object, Double, Boolean) = Function(c As Object, other As Object, maxDistance As Double) DirectCast(c, App.PedBehaviorScript.PedContext).IsNearTarget(DirectCast(other, GTA.Entity), maxDistance)
    ''' <summary>
    ''' The nine fields from kri to CheckSlot copy krh. The field named IsNearTarget is this class's
    ''' delegate, not the PedContext method, and IsNearSource runs the same IsNearTarget check with
    ''' the arguments in the same order.
    ''' </summary>
    Friend Shared kri As Func(Of Object, Object, Double, Boolean) = krh
    Friend Shared IsInReachFn As Func(Of Object, Object, Double, Boolean) = krh
    Friend Shared IsNearTarget As Func(Of Object, Object, Double, Boolean) = krh
    Friend Shared IsNearSource As Func(Of Object, Object, Double, Boolean) = krh
    Friend Shared Target As Func(Of Object, Object, Double, Boolean) = krh
    Friend Shared IsWithinHandler As Func(Of Object, Object, Double, Boolean) = krh
    Friend Shared Slot1 As Func(Of Object, Object, Double, Boolean) = krh
    Friend Shared CheckProc As Func(Of Object, Object, Double, Boolean) = krh
    Friend Shared CheckSlot As Func(Of Object, Object, Double, Boolean) = krh

    ''' <summary>
    ''' krj, IsInReach, Invoke, IsNear, IsWithin and Check all return slot(c, other, maxDistance)
    ''' with no checks of their own, so the answer is whatever the slot decides.
    ''' </summary>
    Friend Shared Function krj(c As Object, other As Object, maxDistance As Double, slot As Func(Of Object, Object, Double, Boolean)) As Boolean
        Return slot(c, other, maxDistance)
    End Function

    Friend Shared Function IsInReach(c As Object, other As Object, maxDistance As Double, slot As Func(Of Object, Object, Double, Boolean)) As Boolean
        Return slot(c, other, maxDistance)
    End Function

    Friend Shared Function Invoke(c As Object, other As Object, maxDistance As Double, slot As Func(Of Object, Object, Double, Boolean)) As Boolean
        Return slot(c, other, maxDistance)
    End Function

    Friend Shared Function IsNear(c As Object, other As Object, maxDistance As Double, slot As Func(Of Object, Object, Double, Boolean)) As Boolean
        Return slot(c, other, maxDistance)
    End Function

    Friend Shared Function IsWithin(c As Object, other As Object, maxDistance As Double, slot As Func(Of Object, Object, Double, Boolean)) As Boolean
        Return slot(c, other, maxDistance)
    End Function

    Friend Shared Function Check(c As Object, other As Object, maxDistance As Double, slot As Func(Of Object, Object, Double, Boolean)) As Boolean
        Return slot(c, other, maxDistance)
    End Function
End Class
