''' <summary>Calls of the form (Entity, Entity, Integer, Vector3, Vector3): Entity.AttachTo(target, boneIndex, offset, rotation); and the 13-argument physical attach.</summary>
Friend NotInheritable Class EntityAttacher
    ''' <summary>
    ''' The attaching entity arrives as Object and is cast with DirectCast, so a non-Entity throws
    ''' InvalidCastException. The target, bone index, offset and rotation go to AttachTo unchanged.
    ''' </summary>
    Friend Shared AttachCall As Action(Of Object, GTA.Entity, Integer, GTA.Math.Vector3, GTA.Math.Vector3) = Sub(e As Object, t As GTA.Entity, b As Integer, o As GTA.Math.Vector3, r As GTA.Math.Vector3) DirectCast(e, GTA.Entity).AttachTo(t, b, o, r)
    Friend Shared AttachHandler As Action(Of Object, GTA.Entity, Integer, GTA.Math.Vector3, GTA.Math.Vector3) = AttachCall
    Friend Shared AttachToken As Action(Of Object, GTA.Entity, Integer, GTA.Math.Vector3, GTA.Math.Vector3) = AttachCall
    ''' <summary>
    ''' Target holds the thirteen-argument Game.Animation.AttachEntityToEntityPhysically, the same
    ''' method EntityAttach.Token is bound to, and it fits only the second Attach overload.
    ''' </summary>
    Friend Shared Target As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Double, Boolean, Boolean, Boolean, Integer) = AddressOf Global.Game.Animation.AttachEntityToEntityPhysically

    ''' <summary>
    ''' Overload resolution picks this five-value form or the thirteen-value form below by argument
    ''' count and types; each only forwards to its slot.
    ''' </summary>
    Friend Shared Sub Attach(e As Object, target As GTA.Entity, boneIndex As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Object, GTA.Entity, Integer, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(e, target, boneIndex, offset, rotation)
    End Sub

    Friend Shared Sub Attach(e As GTA.Entity, target As GTA.Entity, bone1 As Integer, bone2 As Integer, offset1 As GTA.Math.Vector3, offset2 As GTA.Math.Vector3, rotation As GTA.Math.Vector3, p8 As Boolean, breakForce As Double, fixedRot As Boolean, p11 As Boolean, collision As Boolean, p13 As Integer, slot As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Double, Boolean, Boolean, Boolean, Integer))
        slot(e, target, bone1, bone2, offset1, offset2, rotation, p8, breakForce, fixedRot, p11, collision, p13)
    End Sub
End Class
