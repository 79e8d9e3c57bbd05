''' <summary>Calls of the form (String, String) As String.</summary>
Friend NotInheritable Class BlipFactory
    ''' <summary>
    ''' Every other field in this class is set from this one when the class initializes, so each
    ''' starts as the same String.Concat delegate. For example ("ab", "cd") gives "abcd", and ("ab",
    ''' Nothing) gives "ab".
    ''' </summary>
    Friend Shared CombineTarget As Func(Of String, String, String) = Function(a, b) String.Concat(a, b)
    ''' <summary>
    ''' Shared fields initialize in declaration order, and each alias copies the delegate reference
    ''' at that moment. Assigning a new delegate to CombineTarget later does not change this field
    ''' or the fields below it, so each field that is used must be reassigned separately.
    ''' </summary>
    Friend Shared ieh As Func(Of String, String, String) = CombineTarget
    Friend Shared CreateSlot As Func(Of String, String, String) = CombineTarget
    Friend Shared Key As Func(Of String, String, String) = CombineTarget
    Friend Shared Creator As Func(Of String, String, String) = CombineTarget
    Friend Shared Target01 As Func(Of String, String, String) = CombineTarget
    Friend Shared CreateFn As Func(Of String, String, String) = CombineTarget
    Friend Shared CreateHandle As Func(Of String, String, String) = CombineTarget
    Friend Shared Concat As Func(Of String, String, String) = CombineTarget
    Friend Shared Target As Func(Of String, String, String) = CombineTarget
    Friend Shared CreateAccessor As Func(Of String, String, String) = CombineTarget
    Friend Shared CombineAction As Func(Of String, String, String) = CombineTarget
    Friend Shared JoinHandler As Func(Of String, String, String) = CombineTarget
    Friend Shared Handler As Func(Of String, String, String) = CombineTarget
    Friend Shared CombineSlot As Func(Of String, String, String) = CombineTarget

    ''' <summary>
    ''' Combine, Create, Invoke, Join, Run and iei all do the same thing: they invoke the slot
    ''' argument with a and b unchanged. The result depends only on which delegate is passed in, not
    ''' on the method name or the fields above. A Nothing slot throws NullReferenceException.
    ''' </summary>
    Friend Shared Function Combine(a As String, b As String, slot As Func(Of String, String, String)) As String
        Return slot(a, b)
    End Function

    Friend Shared Function Create(a As String, b As String, slot As Func(Of String, String, String)) As String
        Return slot(a, b)
    End Function

    Friend Shared Function Invoke(a As String, b As String, slot As Func(Of String, String, String)) As String
        Return slot(a, b)
    End Function

    Friend Shared Function Join(a As String, b As String, slot As Func(Of String, String, String)) As String
        Return slot(a, b)
    End Function

    Friend Shared Function Run(a As String, b As String, slot As Func(Of String, String, String)) As String
        Return slot(a, b)
    End Function

    Friend Shared Function iei(a As String, b As String, slot As Func(Of String, String, String)) As String
        Return slot(a, b)
    End Function
End Class
