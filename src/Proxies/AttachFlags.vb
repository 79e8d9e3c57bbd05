''' <summary>Calls of the form (Boolean) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class AttachFlags
    ''' <summary>
    ''' jkw converts a Boolean to an InputArgument through the library's conversion operator.
    ''' BoolOp, ToArgumentFn, FromBoolRef and Converter copy it at class initialization.
    ''' </summary>
    Friend Shared jkw As Func(Of Boolean, GTA.Native.InputArgument) = Function(a) CType(a, GTA.Native.InputArgument)
    Friend Shared BoolOp As Func(Of Boolean, GTA.Native.InputArgument) = jkw
    Friend Shared ToArgumentFn As Func(Of Boolean, GTA.Native.InputArgument) = jkw
    Friend Shared FromBoolRef As Func(Of Boolean, GTA.Native.InputArgument) = jkw
    Friend Shared Converter As Func(Of Boolean, GTA.Native.InputArgument) = jkw

    ''' <summary>
    ''' FromBool, ToArg, ToArgument and jkx are interchangeable. Each returns the given slot's
    ''' result for a and ignores the fields above.
    ''' </summary>
    Friend Shared Function FromBool(a As Boolean, slot As Func(Of Boolean, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function ToArg(a As Boolean, slot As Func(Of Boolean, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function ToArgument(a As Boolean, slot As Func(Of Boolean, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function jkx(a As Boolean, slot As Func(Of Boolean, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function
End Class
