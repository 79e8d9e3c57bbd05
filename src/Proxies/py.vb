''' <summary>Calls of the form (Short) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class py
    ''' <summary>
    ''' Widens the Short to Integer first, so the Integer conversion is used; for example -1S
    ''' becomes -1.
    ''' </summary>
    Friend Shared jnr As Func(Of Short, GTA.Native.InputArgument) = Function(a) CType(CInt(a), GTA.Native.InputArgument)

    ''' <summary>
    ''' Returns the slot's conversion.
    ''' </summary>
    Friend Shared Function jns(a As Short, slot As Func(Of Short, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function
End Class
