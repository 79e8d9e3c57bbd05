''' <summary>Calls of the form (Ped, Double): Game.Animation.StopPedSecondaryTask(ped, blendOut), as wt.khe in the twin class (75.vb).</summary>
Friend NotInheritable Class PedTaskCalls
    Friend Shared RunCall As Action(Of GTA.Ped, Double) = AddressOf Global.Game.Animation.StopPedSecondaryTask

    Friend Shared Sub Run(ped As GTA.Ped, blendOut As Double, slot As Action(Of GTA.Ped, Double))
        slot(ped, blendOut)
    End Sub
End Class
