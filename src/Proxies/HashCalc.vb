''' <summary>Calls of the form (Weapon) As WeaponHash: Weapon.Hash.</summary>
Friend NotInheritable Class HashCalc
    Friend Shared imu As Func(Of GTA.Weapon, GTA.Native.WeaponHash) = Function(w As GTA.Weapon) w.Hash

    Friend Shared Function imv(w As GTA.Weapon, slot As Func(Of GTA.Weapon, GTA.Native.WeaponHash)) As GTA.Native.WeaponHash
        Return slot(w)
    End Function
End Class
