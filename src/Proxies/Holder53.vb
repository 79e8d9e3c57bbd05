''' <summary>Calls of the form (Type, MethodInfo) As Delegate.</summary>
Friend NotInheritable Class Holder53
    Friend Shared Holder53Slot01 As Func(Of Type, Reflection.MethodInfo, [Delegate]) = AddressOf [Delegate].CreateDelegate

    Friend Shared Function Invoke(t As Type, method As Reflection.MethodInfo, slot As Func(Of Type, Reflection.MethodInfo, [Delegate])) As [Delegate]
        Return slot(t, method)
    End Function
End Class
