''' <summary>Calls of the form (Object, Boolean) As Object.</summary>
Friend NotInheritable Class Holder38
    ''' <summary>
    ''' a must be a PedEntry; whatever ApplyRagdollEffects returns is passed back typed as Object.
    ''' </summary>
    Friend Shared Holder38Slot01 As Func(Of Object, Boolean, Object) = Function(a, b) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects.PedEntry).ApplyRagdollEffects(b)
    ''' <summary>
    ''' Slot02 copies Slot01's delegate and relies on the line above having run first.
    ''' </summary>
    Friend Shared Holder38Slot02 As Func(Of Object, Boolean, Object) = Holder38Slot01

    ''' <summary>
    ''' Invoke and Run behave identically and return the slot's result.
    ''' </summary>
    Friend Shared Function Invoke(a As Object, b As Boolean, slot As Func(Of Object, Boolean, Object)) As Object
        Return slot(a, b)
    End Function

    Friend Shared Function Run(a As Object, b As Boolean, slot As Func(Of Object, Boolean, Object)) As Object
        Return slot(a, b)
    End Function
End Class
