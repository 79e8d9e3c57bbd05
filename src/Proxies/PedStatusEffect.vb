''' <summary>Calls of the form (Ped, String, Double, Double): applies a damage pack to a ped.</summary>
Friend NotInheritable Class PedStatusEffect
    Friend Shared jti As Action(Of GTA.Ped, String, Double, Double) = AddressOf Game.Animation.ApplyDamagePack
    Friend Shared ApplyOp As Action(Of GTA.Ped, String, Double, Double) = jti

    Friend Shared Sub jtj(p As GTA.Ped, pack As String, damage As Double, multiplier As Double, slot As Action(Of GTA.Ped, String, Double, Double))
        slot(p, pack, damage, multiplier)
    End Sub

    Friend Shared Sub Apply(p As GTA.Ped, pack As String, damage As Double, multiplier As Double, slot As Action(Of GTA.Ped, String, Double, Double))
        slot(p, pack, damage, multiplier)
    End Sub
End Class
