''' <summary>Calls of the form (Object, Object, Integer) As Boolean.</summary>
Friend NotInheritable Class Holder37
    ''' <summary>
    ''' a is cast to PedEffects and b is converted to Ped, so a non-Ped second argument throws
    ''' InvalidCastException before IsWithinRange runs.
    ''' </summary>
    Friend Shared Holder37Slot01 As Func(Of Object, Object, Integer, Boolean) = Function(a, b, c) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects).IsWithinRange(CType(b, GTA.Ped), c)
    ''' <summary>
    ''' Slot02 is the same delegate instance as Slot01 and depends on Slot01 being initialized
    ''' first.
    ''' </summary>
    Friend Shared Holder37Slot02 As Func(Of Object, Object, Integer, Boolean) = Holder37Slot01

    ''' <summary>
    ''' Invoke and Run return the slot's Boolean unchanged.
    ''' </summary>
    Friend Shared Function Invoke(a As Object, b As Object, c As Integer, slot As Func(Of Object, Object, Integer, Boolean)) As Boolean
        Return slot(a, b, c)
    End Function

    Friend Shared Function Run(a As Object, b As Object, c As Integer, slot As Func(Of Object, Object, Integer, Boolean)) As Boolean
        Return slot(a, b, c)
    End Function
End Class
