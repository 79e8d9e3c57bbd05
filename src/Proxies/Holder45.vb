''' <summary>Calls of the form () As List(Of Entity): the entities the last crowd scan found (CrowdController.ScannedEntities).</summary>
Friend NotInheritable Class Holder45
    Friend Shared Holder45Slot01 As Func(Of List(Of GTA.Entity)) = Function() PedTracking.PedSystem.Crowds.CrowdController.ScannedEntities

    Friend Shared Function Read(slot As Func(Of List(Of GTA.Entity))) As List(Of GTA.Entity)
        Return slot()
    End Function

    Friend Shared Function GetEntities(slot As Func(Of List(Of GTA.Entity))) As List(Of GTA.Entity)
        Return slot()
    End Function

    Friend Shared Function GetAll(slot As Func(Of List(Of GTA.Entity))) As List(Of GTA.Entity)
        Return slot()
    End Function
End Class
