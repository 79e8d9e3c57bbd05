''' <summary>Calls of the form (Ped, Integer, Ped, Boolean): a ped is damaged by another.</summary>
Friend NotInheritable Class th
    Friend Shared jwm As Action(Of GTA.Ped, Integer, GTA.Ped, Boolean) = AddressOf Game.Animation.DamagePed

    Friend Shared Sub jwn(ped As GTA.Ped, amount As Integer, attacker As GTA.Ped, armorFirst As Boolean, slot As Action(Of GTA.Ped, Integer, GTA.Ped, Boolean))
        slot(ped, amount, attacker, armorFirst)
    End Sub
End Class
