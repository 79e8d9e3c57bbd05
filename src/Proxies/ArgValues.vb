''' <summary>Calls of the form (Integer) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class ArgValues
    ''' <summary>
    ''' jik wraps an Integer in an InputArgument through the library's conversion operator. The nine
    ''' fields after it copy this same delegate at class initialization, so reassigning jik later
    ''' does not change them.
    ''' </summary>
    Friend Shared jik As Func(Of Integer, GTA.Native.InputArgument) = Function(a) CType(a, GTA.Native.InputArgument)
    Friend Shared FromInteger As Func(Of Integer, GTA.Native.InputArgument) = jik
    Friend Shared IntOp As Func(Of Integer, GTA.Native.InputArgument) = jik
    Friend Shared FromIntRef As Func(Of Integer, GTA.Native.InputArgument) = jik
    Friend Shared Converter As Func(Of Integer, GTA.Native.InputArgument) = jik
    Friend Shared Op As Func(Of Integer, GTA.Native.InputArgument) = jik
    Friend Shared FromIntHandler As Func(Of Integer, GTA.Native.InputArgument) = jik
    Friend Shared FromFn As Func(Of Integer, GTA.Native.InputArgument) = jik
    Friend Shared FromIntTarget As Func(Of Integer, GTA.Native.InputArgument) = jik
    Friend Shared Handler As Func(Of Integer, GTA.Native.InputArgument) = jik

    ''' <summary>
    ''' From, FromInt, Run, ToArg and jil all return whatever the given slot returns for a. None of
    ''' them reads the fields above, so the caller must pass a delegate, and a Nothing slot throws
    ''' NullReferenceException.
    ''' </summary>
    Friend Shared Function From(a As Integer, slot As Func(Of Integer, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function FromInt(a As Integer, slot As Func(Of Integer, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function Run(a As Integer, slot As Func(Of Integer, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function ToArg(a As Integer, slot As Func(Of Integer, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function jil(a As Integer, slot As Func(Of Integer, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function
End Class
