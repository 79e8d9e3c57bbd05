''' <summary>Calls of the form (Random, Integer, Integer) As Integer: Random.Next(min, max). RandomPicker is another name for it.</summary>
Friend NotInheritable Class ArrayHelper
    ''' <summary>
    ''' Random.Next(a, b) returns a value from a up to but not including b. With a = 0 and b = 3 the
    ''' result is 0, 1 or 2, so passing an array's Length as b always yields a valid index.
    ''' </summary>
    Friend Shared jle As Func(Of Random, Integer, Integer, Integer) = Function(r As Random, a As Integer, b As Integer) r.Next(a, b)
    ''' <summary>
    ''' The ten aliases copy jle once at class initialization and all share that delegate. The
    ''' Random passed in, not any field, carries the sequence state.
    ''' </summary>
    Friend Shared BetweenFn As Func(Of Random, Integer, Integer, Integer) = jle
    Friend Shared Handler As Func(Of Random, Integer, Integer, Integer) = jle
    Friend Shared NextHandle As Func(Of Random, Integer, Integer, Integer) = jle
    Friend Shared NextIndexCall As Func(Of Random, Integer, Integer, Integer) = jle
    Friend Shared NextIndexHandle As Func(Of Random, Integer, Integer, Integer) = jle
    Friend Shared NextIntHandle As Func(Of Random, Integer, Integer, Integer) = jle
    Friend Shared NextIntHandler As Func(Of Random, Integer, Integer, Integer) = jle
    Friend Shared NextTarget As Func(Of Random, Integer, Integer, Integer) = jle
    Friend Shared Picker As Func(Of Random, Integer, Integer, Integer) = jle
    Friend Shared RangePick As Func(Of Random, Integer, Integer, Integer) = jle

    ''' <summary>
    ''' Between and the eight functions after it forward r, a and b to the slot unchanged. With the
    ''' default delegate, a equal to b returns a, and a greater than b makes Random.Next throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Friend Shared Function Between(r As Random, a As Integer, b As Integer, slot As Func(Of Random, Integer, Integer, Integer)) As Integer
        Return slot(r, a, b)
    End Function

    ''' <summary>
    ''' Next is a Visual Basic keyword, so this name needs brackets.
    ''' </summary>
    Friend Shared Function [Next](r As Random, a As Integer, b As Integer, slot As Func(Of Random, Integer, Integer, Integer)) As Integer
        Return slot(r, a, b)
    End Function

    Friend Shared Function NextIn(r As Random, a As Integer, b As Integer, slot As Func(Of Random, Integer, Integer, Integer)) As Integer
        Return slot(r, a, b)
    End Function

    Friend Shared Function NextInRange(r As Random, a As Integer, b As Integer, slot As Func(Of Random, Integer, Integer, Integer)) As Integer
        Return slot(r, a, b)
    End Function

    Friend Shared Function NextIndex(r As Random, a As Integer, b As Integer, slot As Func(Of Random, Integer, Integer, Integer)) As Integer
        Return slot(r, a, b)
    End Function

    Friend Shared Function NextInt(r As Random, a As Integer, b As Integer, slot As Func(Of Random, Integer, Integer, Integer)) As Integer
        Return slot(r, a, b)
    End Function

    Friend Shared Function NextValue(r As Random, a As Integer, b As Integer, slot As Func(Of Random, Integer, Integer, Integer)) As Integer
        Return slot(r, a, b)
    End Function

    Friend Shared Function Pick(r As Random, a As Integer, b As Integer, slot As Func(Of Random, Integer, Integer, Integer)) As Integer
        Return slot(r, a, b)
    End Function

    Friend Shared Function jlf(r As Random, a As Integer, b As Integer, slot As Func(Of Random, Integer, Integer, Integer)) As Integer
        Return slot(r, a, b)
    End Function
End Class
