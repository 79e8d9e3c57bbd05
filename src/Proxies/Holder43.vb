''' <summary>Calls of the form (CrowdController) As Boolean: CrowdController.UpdatePeds, the throttled target scan.</summary>
Friend NotInheritable Class Holder43
    Friend Shared Holder43Slot01 As Func(Of PedTracking.PedSystem.Crowds.CrowdController, Boolean) = Function(controller As PedTracking.PedSystem.Crowds.CrowdController) controller.UpdatePeds()

    Friend Shared Function Run(controller As PedTracking.PedSystem.Crowds.CrowdController, slot As Func(Of PedTracking.PedSystem.Crowds.CrowdController, Boolean)) As Boolean
        Return slot(controller)
    End Function
End Class
