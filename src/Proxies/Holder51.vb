''' <summary>Calls of the form (Type) As FieldInfo().</summary>
Friend NotInheritable Class Holder51
    Friend Shared Holder51Slot01 As Func(Of Type, Reflection.FieldInfo()) = Function(t) t.GetFields()

    Friend Shared Function Invoke(t As Type, slot As Func(Of Type, Reflection.FieldInfo())) As Reflection.FieldInfo()
        Return slot(t)
    End Function
End Class
