''' <summary>Calls of the form (WeaponCollection) As Weapon: WeaponCollection.Current.</summary>
Friend NotInheritable Class StringHasher
    Friend Shared ims As Func(Of GTA.WeaponCollection, GTA.Weapon) = Function(w As GTA.WeaponCollection) w.Current

    Friend Shared Function imt(w As GTA.WeaponCollection, slot As Func(Of GTA.WeaponCollection, GTA.Weapon)) As GTA.Weapon
        Return slot(w)
    End Function
End Class
