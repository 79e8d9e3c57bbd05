''' <summary>Calls of the form (RuntimeTypeHandle) As Type; the files pass the type that the handle was taken of.</summary>
Friend NotInheritable Class TypeInfoReader
    Friend Shared Slot As Func(Of RuntimeTypeHandle, Type) = AddressOf Type.GetTypeFromHandle

    Friend Shared Function Invoke(t As Type, slot As Func(Of RuntimeTypeHandle, Type)) As Type
        Return slot(t.TypeHandle)
    End Function
End Class
