''' <summary>Calls of the form (PedEffects, Ped, Boolean) As BodyHit: PedEffects.RegisterHit(target, trackPeds).</summary>
Friend NotInheritable Class Holder28
    Friend Shared Holder28Slot01 As Func(Of Object, GTA.Ped, Boolean, Object) = Function(g, p, t) DirectCast(g, Global.Menu.ScriptHost.Incidents.PedEffects).RegisterHit(p, t)

    Friend Shared Function lsh(g As Object, target As GTA.Ped, trackPeds As Boolean, slot As Func(Of Object, GTA.Ped, Boolean, Object)) As Object
        Return slot(g, target, trackPeds)
    End Function
End Class
