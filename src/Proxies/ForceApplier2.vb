''' <summary>Calls of the form (PedContext, Double, Boolean): the character is pushed along its velocity.</summary>
Friend NotInheritable Class ForceApplier2
    ''' <summary>
    ''' The context must be a PedContext; speed and the flag pass straight to ApplyVelocity in that
    ''' order.
    ''' </summary>
    Friend Shared knx As Action(Of Object, Double, Boolean) = Sub(c, s, i) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyVelocity(s, i)
    ''' <summary>
    ''' kny, ApplyVelocity, ApplyHandler and Push are copies of knx taken at initialization; the
    ''' field ApplyVelocity is distinct from the PedContext method of the same name.
    ''' </summary>
    Friend Shared kny As Action(Of Object, Double, Boolean) = knx
    Friend Shared ApplyVelocity As Action(Of Object, Double, Boolean) = knx
    Friend Shared ApplyHandler As Action(Of Object, Double, Boolean) = knx
    Friend Shared Push As Action(Of Object, Double, Boolean) = knx

    ''' <summary>
    ''' knz, Invoke and Apply forward to the given slot.
    ''' </summary>
    Friend Shared Sub knz(context As Object, speed As Double, ignoreLimit As Boolean, slot As Action(Of Object, Double, Boolean))
        slot(context, speed, ignoreLimit)
    End Sub

    Friend Shared Sub Invoke(context As Object, speed As Double, ignoreLimit As Boolean, slot As Action(Of Object, Double, Boolean))
        slot(context, speed, ignoreLimit)
    End Sub

    Friend Shared Sub Apply(context As Object, speed As Double, ignoreLimit As Boolean, slot As Action(Of Object, Double, Boolean))
        slot(context, speed, ignoreLimit)
    End Sub
End Class
