''' <summary>Calls of the form (FieldInfo) As Integer.</summary>
Friend NotInheritable Class Holder05
    Friend Shared Holder05Slot02 As Func(Of Reflection.FieldInfo, Integer) = Function(f) f.MetadataToken

    Friend Shared Function Invoke(f As Reflection.FieldInfo, slot As Func(Of Reflection.FieldInfo, Integer)) As Integer
        Return slot(f)
    End Function
End Class
