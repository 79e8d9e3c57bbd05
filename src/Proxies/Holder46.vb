''' <summary>Calls of the form (List(Of Entity), Vector3, Boolean): sorts the list by distance to a point (CrowdController.SortByDistance).</summary>
Friend NotInheritable Class Holder46
    Friend Shared Holder46Slot01 As Action(Of List(Of GTA.Entity), GTA.Math.Vector3, Boolean) = Sub(list As List(Of GTA.Entity), point As GTA.Math.Vector3, nearestFirst As Boolean) PedTracking.PedSystem.Crowds.CrowdController.SortByDistance(list, point, nearestFirst)

    Friend Shared Sub Apply(list As List(Of GTA.Entity), point As GTA.Math.Vector3, nearestFirst As Boolean, slot As Action(Of List(Of GTA.Entity), GTA.Math.Vector3, Boolean))
        slot(list, point, nearestFirst)
    End Sub

    Friend Shared Sub Invoke(list As List(Of GTA.Entity), point As GTA.Math.Vector3, nearestFirst As Boolean, slot As Action(Of List(Of GTA.Entity), GTA.Math.Vector3, Boolean))
        slot(list, point, nearestFirst)
    End Sub
End Class
