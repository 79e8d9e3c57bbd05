''' <summary>Calls of the form (dv, Entity, Ped, Boolean, Boolean, Object): registers a struck vehicle with the shared hit buffer.</summary>
Friend NotInheritable Class og
    Friend Shared jhh As Action(Of Object, GTA.Entity, GTA.Ped, Boolean, Boolean, Object) = Sub(buffer As Object, e As GTA.Entity, attacker As GTA.Ped, p3 As Boolean, p4 As Boolean, p5 As Object) DirectCast(buffer, Game.Animation.dv).Register(e, attacker, p3, p4, p5)

    Friend Shared Sub jhi(buffer As Object, e As GTA.Entity, attacker As GTA.Ped, p3 As Boolean, p4 As Boolean, p5 As Object, slot As Action(Of Object, GTA.Entity, GTA.Ped, Boolean, Boolean, Object))
        slot(buffer, e, attacker, p3, p4, p5)
    End Sub
End Class
