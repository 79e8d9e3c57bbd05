''' <summary>Calls of the form (Entity, Entity, Integer, Vector3, Vector3): attach to a bone of another entity.</summary>
Friend NotInheritable Class AttachControl
    Friend Shared AttachCall As Action(Of GTA.Entity, GTA.Entity, Integer, GTA.Math.Vector3, GTA.Math.Vector3) = Sub(e, t, b, p, r) e.AttachTo(t, b, p, r)

    Friend Shared Sub AttachToBone(e As GTA.Entity, target As GTA.Entity, bone As Integer, position As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of GTA.Entity, GTA.Entity, Integer, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(e, target, bone, position, rotation)
    End Sub
End Class
