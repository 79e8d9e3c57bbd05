''' <summary>Calls of the form (Object, Object) As Object.</summary>
Friend NotInheritable Class Holder39
    Friend Shared Holder39Slot01 As Func(Of Object, Object, Object) = Function(a, b) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects).FindHit(CType(b, GTA.Ped))

    Friend Shared Function ltv(a As Object, b As Object, slot As Func(Of Object, Object, Object)) As Object
        Return slot(a, b)
    End Function
End Class
