''' <summary>Calls of the form (Module, Integer) As Type.</summary>
Friend NotInheritable Class Holder50
    Friend Shared Holder50Slot01 As Func(Of Reflection.Module, Integer, Type) = Function(m, token) m.ResolveType(token)

    Friend Shared Function Invoke(m As Reflection.Module, token As Integer, slot As Func(Of Reflection.Module, Integer, Type)) As Type
        Return slot(m, token)
    End Function
End Class
