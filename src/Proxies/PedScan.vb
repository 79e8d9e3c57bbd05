''' <summary>Calls of the form (Ped, Integer, Boolean, Boolean, Integer, Integer, Boolean): CrowdController.ScanEntities, the crowd scan around a ped.</summary>
Friend NotInheritable Class PedScan
    Friend Shared Handler As Action(Of GTA.Ped, Integer, Boolean, Boolean, Integer, Integer, Boolean) = AddressOf PedTracking.PedSystem.Crowds.CrowdController.ScanEntities

    Friend Shared Sub Run(center As GTA.Ped, radius As Integer, withPeds As Boolean, withVehicles As Boolean, maxCount As Integer, modelHash As Integer, skipCenter As Boolean, slot As Action(Of GTA.Ped, Integer, Boolean, Boolean, Integer, Integer, Boolean))
        slot(center, radius, withPeds, withVehicles, maxCount, modelHash, skipCenter)
    End Sub
End Class
