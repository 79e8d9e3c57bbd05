''' <summary>Calls of the form (String) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class ArgConverter2
    ''' <summary>
    ''' CType applies the library's String-to-InputArgument conversion, so text can be passed to a
    ''' native call.
    ''' </summary>
    Friend Shared FromValueHandler As Func(Of String, GTA.Native.InputArgument) = Function(v) CType(v, GTA.Native.InputArgument)

    Friend Shared Function FromValue(value As String, slot As Func(Of String, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(value)
    End Function
End Class
