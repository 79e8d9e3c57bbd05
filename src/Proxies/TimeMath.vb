''' <summary>Calls of the form (Date, Date) As TimeSpan.</summary>
Friend NotInheritable Class TimeMath
    ''' <summary>
    ''' Subtracts with Date's minus operator, so the result is positive when the first argument is
    ''' the later one: a at 12:00:05 and b at 12:00:00 give a TimeSpan of 5 seconds, and swapping
    ''' them gives minus 5 seconds.
    ''' </summary>
    Friend Shared SubtractTarget As Func(Of Date, Date, TimeSpan) = Function(a, b) a - b
    ''' <summary>
    ''' Shared fields initialise once, in declaration order, when the class is first used. So this
    ''' and every alias below takes the delegate that SubtractTarget holds at that moment. Assigning
    ''' SubtractTarget later leaves them unchanged, and each can be reassigned on its own.
    ''' </summary>
    Friend Shared SubtractCall As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared iau As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractDelegate As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared Key As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractHandler As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractOp As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractProxy As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractProc As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractSlot As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared Token As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared Handler As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractHandle As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractRef As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared DefaultTarget As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared Op As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractAccessor As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared Slot1 As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractSource As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared Subtraction As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared SubtractFn As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared Source As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared Difference As Func(Of Date, Date, TimeSpan) = SubtractTarget
    Friend Shared Slot As Func(Of Date, Date, TimeSpan) = SubtractTarget

    ''' <summary>
    ''' Apply, Compute, Invoke, Run, Subtract and iav are interchangeable: each only calls the
    ''' delegate passed in, so the operation comes from the caller's choice of slot. A Nothing slot
    ''' throws NullReferenceException.
    ''' </summary>
    Friend Shared Function Apply(a As Date, b As Date, slot As Func(Of Date, Date, TimeSpan)) As TimeSpan
        Return slot(a, b)
    End Function

    Friend Shared Function Compute(a As Date, b As Date, slot As Func(Of Date, Date, TimeSpan)) As TimeSpan
        Return slot(a, b)
    End Function

    Friend Shared Function Invoke(a As Date, b As Date, slot As Func(Of Date, Date, TimeSpan)) As TimeSpan
        Return slot(a, b)
    End Function

    Friend Shared Function Run(a As Date, b As Date, slot As Func(Of Date, Date, TimeSpan)) As TimeSpan
        Return slot(a, b)
    End Function

    Friend Shared Function Subtract(a As Date, b As Date, slot As Func(Of Date, Date, TimeSpan)) As TimeSpan
        Return slot(a, b)
    End Function

    Friend Shared Function iav(a As Date, b As Date, slot As Func(Of Date, Date, TimeSpan)) As TimeSpan
        Return slot(a, b)
    End Function
End Class
