''' <summary>Calls of the form (Tasks, Vector3, Integer).</summary>
Friend NotInheritable Class qo
    ''' <summary>
    ''' Tells the ped's tasks to flee position p, passing d as the duration.
    ''' </summary>
    Friend Shared jps As Action(Of GTA.Tasks, GTA.Math.Vector3, Integer) = Sub(t, p, d) t.FleeFrom(p, d)

    ''' <summary>
    ''' Forwards to slot.
    ''' </summary>
    Friend Shared Sub jpu(tasks As GTA.Tasks, position As GTA.Math.Vector3, duration As Integer, slot As Action(Of GTA.Tasks, GTA.Math.Vector3, Integer))
        slot(tasks, position, duration)
    End Sub
End Class
