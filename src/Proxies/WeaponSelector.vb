''' <summary>Calls of the form (WeaponCollection, WeaponHash) As Boolean: a weapon is selected.</summary>
Friend NotInheritable Class WeaponSelector
    Friend Shared ChooseRef As Func(Of GTA.WeaponCollection, GTA.Native.WeaponHash, Boolean) = Function(w, h) w.Select(h)

    Friend Shared Function Choose(weapons As GTA.WeaponCollection, hash As GTA.Native.WeaponHash, slot As Func(Of GTA.WeaponCollection, GTA.Native.WeaponHash, Boolean)) As Boolean
        Return slot(weapons, hash)
    End Function
End Class
