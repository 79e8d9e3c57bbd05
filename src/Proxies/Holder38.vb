''' <summary>Calls of the form (Object, Boolean) As Object.</summary>
Friend NotInheritable Class Holder38
    Friend Shared Holder38Slot01 As Func(Of Object, Boolean, Object) = Function(a, b) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects.PedEntry).ApplyRagdollEffects(b)
    ' Target not worked out yet: h own: PedState.ConfigureRagdoll (7:46)
    Friend Shared Holder38Slot02 As Func(Of Object, Boolean, Object)

    Friend Shared Function Invoke(a As Object, b As Boolean, slot As Func(Of Object, Boolean, Object)) As Object
        Return slot(a, b)
    End Function

    Friend Shared Function Run(a As Object, b As Boolean, slot As Func(Of Object, Boolean, Object)) As Object
        Return slot(a, b)
    End Function
End Class
