''' <summary>Calls of the form (Double) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class NativeArgs2
    ''' <summary>
    ''' The Double is narrowed to Single with CSng before conversion, so the native gets a 32-bit
    ''' float; 0.1 becomes the nearest Single, about 0.100000001, and a value beyond Single's range
    ''' becomes infinity rather than throwing.
    ''' </summary>
    Friend Shared jha As Func(Of Double, GTA.Native.InputArgument) = Function(a) CType(CSng(a), GTA.Native.InputArgument)
    ''' <summary>
    ''' The five fields below copy the jha reference; replacing one of them later leaves the rest
    ''' pointing at jha.
    ''' </summary>
    Friend Shared ConvertSlot As Func(Of Double, GTA.Native.InputArgument) = jha
    Friend Shared FromDouble As Func(Of Double, GTA.Native.InputArgument) = jha
    Friend Shared Converter As Func(Of Double, GTA.Native.InputArgument) = jha
    Friend Shared DefaultTarget As Func(Of Double, GTA.Native.InputArgument) = jha
    Friend Shared FromFn As Func(Of Double, GTA.Native.InputArgument) = jha

    ''' <summary>
    ''' Each of the six methods returns slot(a) unchanged, so the Single narrowing happens only when
    ''' the slot passed is jha or one of its copies.
    ''' </summary>
    Friend Shared Function Convert(a As Double, slot As Func(Of Double, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function From(a As Double, slot As Func(Of Double, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function FromValue(a As Double, slot As Func(Of Double, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Double, slot As Func(Of Double, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function Run(a As Double, slot As Func(Of Double, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function jhb(a As Double, slot As Func(Of Double, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function
End Class
