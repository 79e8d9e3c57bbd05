''' <summary>Calls of the form (Ped, Integer, Ped, Boolean): Game.Animation.DamagePed(ped, amount, attacker, armorFirst).</summary>
Friend NotInheritable Class DamageHelper
    Friend Shared ApplyCall As Action(Of GTA.Ped, Integer, GTA.Ped, Boolean) = AddressOf Global.Game.Animation.DamagePed

    Friend Shared Sub Apply(ped As GTA.Ped, amount As Integer, attacker As GTA.Ped, armorFirst As Boolean, slot As Action(Of GTA.Ped, Integer, GTA.Ped, Boolean))
        slot(ped, amount, attacker, armorFirst)
    End Sub
End Class
