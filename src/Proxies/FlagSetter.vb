''' <summary>Calls of the form (PedContext, Boolean, Boolean).</summary>
Friend NotInheritable Class FlagSetter
    ''' <summary>
    ''' The two Booleans reach RunStateMachine in the order they arrive; a context that is not a
    ''' PedContext throws InvalidCastException.
    ''' </summary>
    Friend Shared jji As Action(Of Object, Boolean, Boolean) = Sub(c, a, b) DirectCast(c, App.PedBehaviorScript.PedContext).RunStateMachine(a, b)
    ''' <summary>
    ''' This and Handler are copies of jji taken at initialization.
    ''' </summary>
    Friend Shared SetFlagsOp As Action(Of Object, Boolean, Boolean) = jji
    Friend Shared Handler As Action(Of Object, Boolean, Boolean) = jji

    ''' <summary>
    ''' jjj and SetFlags forward identically to the supplied slot.
    ''' </summary>
    Friend Shared Sub jjj(context As Object, a As Boolean, b As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(context, a, b)
    End Sub

    Friend Shared Sub SetFlags(context As Object, a As Boolean, b As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(context, a, b)
    End Sub
End Class
