''' <summary>Calls of the form (Tasks, Vector3, Single).</summary>
Friend NotInheritable Class Holder18
    ''' <summary>
    ''' Position and radius reach WanderAround unchanged.
    ''' </summary>
    Friend Shared Holder18Slot01 As Action(Of GTA.Tasks, GTA.Math.Vector3, Single) = Sub(t, p, r) t.WanderAround(p, r)

    ''' <summary>
    ''' lqt only forwards its three arguments to the slot, in the same order.
    ''' </summary>
    Friend Shared Sub lqt(tasks As GTA.Tasks, position As GTA.Math.Vector3, radius As Single, slot As Action(Of GTA.Tasks, GTA.Math.Vector3, Single))
        slot(tasks, position, radius)
    End Sub
End Class
