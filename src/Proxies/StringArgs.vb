''' <summary>Calls of the form (String) As InputArgument: the API's InputArgument conversion from String.</summary>
Friend NotInheritable Class StringArgs
    ''' <summary>
    ''' CType applies InputArgument's own conversion from String; Handler copies this delegate.
    ''' </summary>
    Friend Shared Converter As Func(Of String, GTA.Native.InputArgument) = Function(text As String) CType(text, GTA.Native.InputArgument)
    Friend Shared Handler As Func(Of String, GTA.Native.InputArgument) = Converter

    ''' <summary>
    ''' ToArg and Create are identical forwarders.
    ''' </summary>
    Friend Shared Function ToArg(text As String, slot As Func(Of String, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(text)
    End Function

    Friend Shared Function Create(text As String, slot As Func(Of String, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(text)
    End Function
End Class
