''' <summary>Calls of the form (Entity, Entity, Integer, Vector3, Vector3): Entity.AttachTo(entity, boneIndex, position, rotation).</summary>
Friend NotInheritable Class EntityPlacer
    ''' <summary>
    ''' Attaches e to target at boneIndex with the given position offset and rotation. The first
    ''' argument is the entity attached, the second the entity it is attached to.
    ''' </summary>
    Friend Shared PlaceSlot As Action(Of GTA.Entity, GTA.Entity, Integer, GTA.Math.Vector3, GTA.Math.Vector3) = Sub(e As GTA.Entity, target As GTA.Entity, boneIndex As Integer, position As GTA.Math.Vector3, rotation As GTA.Math.Vector3) e.AttachTo(target, boneIndex, position, rotation)

    Friend Shared Sub Place(e As GTA.Entity, target As GTA.Entity, boneIndex As Integer, position As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of GTA.Entity, GTA.Entity, Integer, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(e, target, boneIndex, position, rotation)
    End Sub
End Class
