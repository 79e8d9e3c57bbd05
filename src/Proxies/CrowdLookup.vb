''' <summary>Calls of the form (Crowds, Ped) As CrowdController: the crowd's controller of a ped.</summary>
Friend NotInheritable Class CrowdLookup
    Friend Shared Slot As Func(Of Object, GTA.Ped, PedTracking.PedSystem.Crowds.CrowdController) = Function(crowds As Object, ped As GTA.Ped) DirectCast(crowds, PedTracking.PedSystem.Crowds).FindController(ped)

    Friend Shared Function Invoke(crowds As Object, ped As GTA.Ped, slot As Func(Of Object, GTA.Ped, PedTracking.PedSystem.Crowds.CrowdController)) As PedTracking.PedSystem.Crowds.CrowdController
        Return slot(crowds, ped)
    End Function
End Class
