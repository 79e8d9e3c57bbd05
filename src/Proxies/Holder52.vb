''' <summary>Calls of the form (Module, Integer) As MethodBase.</summary>
Friend NotInheritable Class Holder52
    ''' <summary>
    ''' Resolves a metadata token against the given module; Invoke passes both values to whichever
    ''' slot the caller supplies.
    ''' </summary>
    Friend Shared Holder52Slot01 As Func(Of Reflection.Module, Integer, Reflection.MethodBase) = Function(m, token) m.ResolveMethod(token)

    Friend Shared Function Invoke(m As Reflection.Module, token As Integer, slot As Func(Of Reflection.Module, Integer, Reflection.MethodBase)) As Reflection.MethodBase
        Return slot(m, token)
    End Function
End Class
