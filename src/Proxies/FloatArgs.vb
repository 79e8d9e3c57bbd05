''' <summary>Calls of the form (Single) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class FloatArgs
    ''' <summary>
    ''' CType applies the conversion InputArgument defines for Single, so the value keeps its Single
    ''' type on the way in.
    ''' </summary>
    Friend Shared FromFn As Func(Of Single, GTA.Native.InputArgument) = Function(v) CType(v, GTA.Native.InputArgument)
    Friend Shared FromSingle As Func(Of Single, GTA.Native.InputArgument) = FromFn

    ''' <summary>
    ''' From and Run return the slot's result unchanged.
    ''' </summary>
    Friend Shared Function From(value As Single, slot As Func(Of Single, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(value)
    End Function

    Friend Shared Function Run(value As Single, slot As Func(Of Single, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(value)
    End Function
End Class
