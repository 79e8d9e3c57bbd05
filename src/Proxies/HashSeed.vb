''' <summary>Calls of the form (Ped) As WeaponCollection.</summary>
Friend NotInheritable Class HashSeed
    ''' <summary>
    ''' Reads the ped's Weapons collection; WeaponsRef shares this delegate, copied when the type
    ''' initializes.
    ''' </summary>
    Friend Shared imq As Func(Of GTA.Ped, GTA.WeaponCollection) = Function(p) p.Weapons
    Friend Shared WeaponsRef As Func(Of GTA.Ped, GTA.WeaponCollection) = imq

    ''' <summary>
    ''' imr and GetWeapons both only run the slot they are given.
    ''' </summary>
    Friend Shared Function imr(ped As GTA.Ped, slot As Func(Of GTA.Ped, GTA.WeaponCollection)) As GTA.WeaponCollection
        Return slot(ped)
    End Function

    Friend Shared Function GetWeapons(ped As GTA.Ped, slot As Func(Of GTA.Ped, GTA.WeaponCollection)) As GTA.WeaponCollection
        Return slot(ped)
    End Function
End Class
