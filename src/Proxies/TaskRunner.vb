''' <summary>Calls of the form (Tasks, Entity, Integer).</summary>
Friend NotInheritable Class TaskRunner
    ''' <summary>
    ''' Makes the ped look at the entity for the given duration.
    ''' </summary>
    Friend Shared RunRef As Action(Of GTA.Tasks, GTA.Entity, Integer) = Sub(t, e, d) t.LookAt(e, d)

    Friend Shared Sub Run(tasks As GTA.Tasks, target As GTA.Entity, duration As Integer, slot As Action(Of GTA.Tasks, GTA.Entity, Integer))
        slot(tasks, target, duration)
    End Sub
End Class
