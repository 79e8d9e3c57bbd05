''' <summary>Calls of the form (String()) As String.</summary>
Friend NotInheritable Class ArrayJoiner
    ''' <summary>
    ''' String.Concat joins the elements with no separator, so {"a", "b"} gives "ab". Nothing
    ''' elements count as empty, while a Nothing array throws ArgumentNullException.
    ''' </summary>
    Friend Shared JoinTarget As Func(Of String(), String) = Function(a) String.Concat(a)
    Friend Shared jrx As Func(Of String(), String) = JoinTarget
    Friend Shared JoinOp As Func(Of String(), String) = JoinTarget
    Friend Shared Handler As Func(Of String(), String) = JoinTarget
    Friend Shared JoinHandler As Func(Of String(), String) = JoinTarget

    ''' <summary>
    ''' Join and jry return the slot's result for a unchanged.
    ''' </summary>
    Friend Shared Function Join(a As String(), slot As Func(Of String(), String)) As String
        Return slot(a)
    End Function

    Friend Shared Function jry(a As String(), slot As Func(Of String(), String)) As String
        Return slot(a)
    End Function
End Class
