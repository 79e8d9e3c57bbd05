''' <summary>Calls of the form (Ped, Double): Game.Animation.StopPedSecondaryTask(ped, blendOut), as wt.khe in the twin class (76.vb).</summary>
Friend NotInheritable Class PedTaskRunner
    Friend Shared Target As Action(Of GTA.Ped, Double) = AddressOf Global.Game.Animation.StopPedSecondaryTask

    Friend Shared Sub Invoke(ped As GTA.Ped, blendOut As Double, slot As Action(Of GTA.Ped, Double))
        slot(ped, blendOut)
    End Sub
End Class
