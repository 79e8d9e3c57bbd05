''' <summary>Calls of the form (CrowdController) As Object: CrowdController.IsRecentHit, a boxed Boolean.</summary>
Friend NotInheritable Class Holder49
    Friend Shared Holder49Slot01 As Func(Of PedTracking.PedSystem.Crowds.CrowdController, Object) = Function(controller As PedTracking.PedSystem.Crowds.CrowdController) controller.IsRecentHit()

    Friend Shared Function Read(controller As PedTracking.PedSystem.Crowds.CrowdController, slot As Func(Of PedTracking.PedSystem.Crowds.CrowdController, Object)) As Object
        Return slot(controller)
    End Function
End Class
