''' <summary>Calls of the form (String) As InputArgument: the implicit InputArgument conversion of a string.</summary>
Friend NotInheritable Class NativeStrings
    Friend Shared FromStringHandler As Func(Of String, GTA.Native.InputArgument) = Function(s As String) CType(s, GTA.Native.InputArgument)

    Friend Shared Function FromString(s As String, slot As Func(Of String, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(s)
    End Function
End Class
