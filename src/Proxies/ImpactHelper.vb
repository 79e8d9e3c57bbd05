''' <summary>Calls of the form (Tasks, Vector3, Integer): Tasks.LookAt.</summary>
Friend NotInheritable Class ImpactHelper
    ''' <summary>
    ''' Has the task manager look at a world position for the given duration; Invoke only forwards
    ''' to the supplied slot.
    ''' </summary>
    Friend Shared ApplySlot As Action(Of GTA.Tasks, GTA.Math.Vector3, Integer) = Sub(t, position, duration) t.LookAt(position, duration)

    Friend Shared Sub Invoke(t As GTA.Tasks, position As GTA.Math.Vector3, duration As Integer, slot As Action(Of GTA.Tasks, GTA.Math.Vector3, Integer))
        slot(t, position, duration)
    End Sub
End Class
