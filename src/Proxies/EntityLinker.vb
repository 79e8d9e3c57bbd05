''' <summary>Calls of the form (Entity, Entity, Integer, Integer, Vector3, Vector3, Boolean x6): the mod's ATTACH_ENTITY_TO_ENTITY helper.</summary>
Friend NotInheritable Class EntityLinker
    ''' <summary>
    ''' kiq binds Game.Animation.AttachEntityToEntity, and the ten fields below are copies taken at
    ''' type initialization. Reassigning kiq later leaves them on the original delegate, so each
    ''' copy must be changed separately.
    ''' </summary>
    Friend Shared kiq As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = AddressOf Global.Game.Animation.AttachEntityToEntity
    Friend Shared AttachEntity As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = kiq
    Friend Shared AttachBoneToken As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = kiq
    Friend Shared AttachCall As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = kiq
    Friend Shared AttachHandle As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = kiq
    Friend Shared AttachHandler As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = kiq
    Friend Shared AttachOp As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = kiq
    Friend Shared Key As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = kiq
    Friend Shared LinkSlot As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = kiq
    Friend Shared Target As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = kiq
    Friend Shared Token As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = kiq

    ''' <summary>
    ''' Attach forwards its twelve values to slot in declared order without checking or converting
    ''' any of them. For kiq and its copies, AttachEntityToEntity decides what each value means.
    ''' </summary>
    Friend Shared Sub Attach(e As GTA.Entity, target As GTA.Entity, p3 As Integer, boneIndex As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, p9 As Boolean, softPinning As Boolean, collision As Boolean, isPed As Boolean, p13 As Boolean, fixedRot As Boolean, slot As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean))
        ' The delegate type matches arguments by position. p3 and boneIndex are both Integer, and
        ' the six flags are all Boolean, so swapping two of them still compiles but silently
        ' changes the attachment.
        slot(e, target, p3, boneIndex, offset, rotation, p9, softPinning, collision, isPed, p13, fixedRot)
    End Sub

    ''' <summary>
    ''' AttachBone has the same body as Attach. The name adds no bone-specific handling; boneIndex
    ''' is passed through like every other value.
    ''' </summary>
    Friend Shared Sub AttachBone(e As GTA.Entity, target As GTA.Entity, p3 As Integer, boneIndex As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, p9 As Boolean, softPinning As Boolean, collision As Boolean, isPed As Boolean, p13 As Boolean, fixedRot As Boolean, slot As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(e, target, p3, boneIndex, offset, rotation, p9, softPinning, collision, isPed, p13, fixedRot)
    End Sub

    ''' <summary>
    ''' Invoke, like the other four Subs here, needs a slot that is not Nothing. Calling a Nothing
    ''' delegate throws NullReferenceException before anything is attached.
    ''' </summary>
    Friend Shared Sub Invoke(e As GTA.Entity, target As GTA.Entity, p3 As Integer, boneIndex As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, p9 As Boolean, softPinning As Boolean, collision As Boolean, isPed As Boolean, p13 As Boolean, fixedRot As Boolean, slot As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(e, target, p3, boneIndex, offset, rotation, p9, softPinning, collision, isPed, p13, fixedRot)
    End Sub

    ''' <summary>
    ''' Link(prop, ped, p3, boneIndex, offset, rotation, six flags, kiq) reaches
    ''' AttachEntityToEntity with e as its first argument and target as its second, the same order
    ''' as the parameters here.
    ''' </summary>
    Friend Shared Sub Link(e As GTA.Entity, target As GTA.Entity, p3 As Integer, boneIndex As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, p9 As Boolean, softPinning As Boolean, collision As Boolean, isPed As Boolean, p13 As Boolean, fixedRot As Boolean, slot As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(e, target, p3, boneIndex, offset, rotation, p9, softPinning, collision, isPed, p13, fixedRot)
    End Sub

    ''' <summary>
    ''' kir is a fifth copy of the same pass-through. All five Subs give identical results for the
    ''' same arguments and slot.
    ''' </summary>
    Friend Shared Sub kir(e As GTA.Entity, target As GTA.Entity, p3 As Integer, boneIndex As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, p9 As Boolean, softPinning As Boolean, collision As Boolean, isPed As Boolean, p13 As Boolean, fixedRot As Boolean, slot As Action(Of GTA.Entity, GTA.Entity, Integer, Integer, GTA.Math.Vector3, GTA.Math.Vector3, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(e, target, p3, boneIndex, offset, rotation, p9, softPinning, collision, isPed, p13, fixedRot)
    End Sub
End Class
