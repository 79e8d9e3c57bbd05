''' <summary>Calls of the form (Ped, Double): Game.Animation.StopPedSecondaryTask(ped, blendOut), as PedTaskCalls at a state's start.</summary>
Friend NotInheritable Class PedMotion
    Friend Shared Token As Action(Of GTA.Ped, Double) = AddressOf Global.Game.Animation.StopPedSecondaryTask
    Friend Shared StartOp As Action(Of GTA.Ped, Double) = Token

    Friend Shared Sub Apply(ped As GTA.Ped, blendOut As Double, slot As Action(Of GTA.Ped, Double))
        slot(ped, blendOut)
    End Sub

    Friend Shared Sub Start(ped As GTA.Ped, blendOut As Double, slot As Action(Of GTA.Ped, Double))
        slot(ped, blendOut)
    End Sub
End Class
