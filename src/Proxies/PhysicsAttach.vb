''' <summary>Calls of the form (Entity, Entity, Integer, Integer, Vector3, Vector3, Vector3, Boolean, Double, Boolean, Boolean, Boolean, Integer): a physical attachment.</summary>
Friend NotInheritable Class PhysicsAttach
    Friend Shared AttachCall As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Double, Boolean, Boolean, Boolean, Integer) = AddressOf Game.Animation.AttachEntityToEntityPhysically

    Friend Shared Sub Attach(e As GTA.Entity, target As GTA.Entity, bone1 As Integer, bone2 As Integer, offset1 As GTA.Math.Vector3, offset2 As GTA.Math.Vector3, rotation As GTA.Math.Vector3, p8 As Boolean, breakForce As Double, fixedRot As Boolean, p11 As Boolean, collision As Boolean, p13 As Integer, slot As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Double, Boolean, Boolean, Boolean, Integer))
        slot(e, target, bone1, bone2, offset1, offset2, rotation, p8, breakForce, fixedRot, p11, collision, p13)
    End Sub
End Class
