''' <summary>Calls of the form (CrowdController) As List(Of Ped): CrowdController.GatherPedsRanked, a ped of the other side.</summary>
Friend NotInheritable Class Holder47
    Friend Shared Holder47Slot01 As Func(Of PedTracking.PedSystem.Crowds.CrowdController, List(Of GTA.Ped)) = Function(controller As PedTracking.PedSystem.Crowds.CrowdController) controller.GatherPedsRanked()

    Friend Shared Function Read(controller As PedTracking.PedSystem.Crowds.CrowdController, slot As Func(Of PedTracking.PedSystem.Crowds.CrowdController, List(Of GTA.Ped))) As List(Of GTA.Ped)
        Return slot(controller)
    End Function
End Class
