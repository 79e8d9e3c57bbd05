''' <summary>Calls of the form (GrabController, Entity, Double, Boolean, Boolean, Integer, Vector3): GrabController.MoveTo(target, speed, running, precise, timeout, position).</summary>
Friend NotInheritable Class ChaseTasks
    Friend Shared GoToEntitySource As Action(Of Object, GTA.Entity, Double, Boolean, Boolean, Integer, GTA.Math.Vector3) = Sub(g As Object, e As GTA.Entity, speed As Double, running As Boolean, precise As Boolean, timeout As Integer, position As GTA.Math.Vector3) DirectCast(g, Grabbing.GrabController).MoveTo(e, speed, running, precise, timeout, position)

    Friend Shared Sub GoToEntity(g As Object, e As GTA.Entity, speed As Double, running As Boolean, precise As Boolean, timeout As Integer, position As GTA.Math.Vector3, slot As Action(Of Object, GTA.Entity, Double, Boolean, Boolean, Integer, GTA.Math.Vector3))
        slot(g, e, speed, running, precise, timeout, position)
    End Sub
End Class
