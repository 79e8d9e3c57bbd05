''' <summary>Calls of the form (RagdollData, Ped, Double): Game.Animation.RagdollData.Stop(ped, blendOut).</summary>
Friend NotInheritable Class RagdollBlender
    Friend Shared kzp As Action(Of Object, GTA.Ped, Double) = Sub(r, p, b) DirectCast(r, Global.Game.Animation.RagdollData).Stop(p, b)

    Friend Shared Sub kzr(r As Object, ped As GTA.Ped, blendOut As Double, slot As Action(Of Object, GTA.Ped, Double))
        slot(r, ped, blendOut)
    End Sub
End Class
