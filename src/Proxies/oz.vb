''' <summary>Calls of the form (String) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class oz
    ''' <summary>
    ''' Converts the string through InputArgument's conversion so it can be passed to native calls.
    ''' </summary>
    Friend Shared jku As Func(Of String, GTA.Native.InputArgument) = Function(a) CType(a, GTA.Native.InputArgument)

    ''' <summary>
    ''' Returns the slot's conversion.
    ''' </summary>
    Friend Shared Function jkv(a As String, slot As Func(Of String, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function
End Class
