''' <summary>Calls of the form (List(Of Ped), Vector3, Boolean): sorts the list by distance to a point (CrowdController.SortByDistance).</summary>
Friend NotInheritable Class Holder48
    Friend Shared Holder48Slot01 As Action(Of List(Of GTA.Ped), GTA.Math.Vector3, Boolean) = Sub(list As List(Of GTA.Ped), point As GTA.Math.Vector3, nearestFirst As Boolean) PedTracking.PedSystem.Crowds.CrowdController.SortByDistance(list, point, nearestFirst)

    Friend Shared Sub Apply(list As List(Of GTA.Ped), point As GTA.Math.Vector3, nearestFirst As Boolean, slot As Action(Of List(Of GTA.Ped), GTA.Math.Vector3, Boolean))
        slot(list, point, nearestFirst)
    End Sub
End Class
