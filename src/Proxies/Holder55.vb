''' <summary>Calls of the form (Type) As Module.</summary>
Friend NotInheritable Class Holder55
    Friend Shared Holder55Slot01 As Func(Of Type, Reflection.Module) = Function(t) t.Module

    Friend Shared Function Invoke(t As Type, slot As Func(Of Type, Reflection.Module)) As Reflection.Module
        Return slot(t)
    End Function
End Class
