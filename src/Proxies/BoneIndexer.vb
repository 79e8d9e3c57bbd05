''' <summary>Calls of the form (Ped, Bone) As Integer: Ped.GetBoneIndex(Bone); and (Entity, Integer) As Vector3: the world position of a bone index.</summary>
Friend NotInheritable Class BoneIndexer
    ''' <summary>
    ''' The Object argument is DirectCast to Ped, so any other type throws InvalidCastException. The
    ''' four fields below capture this delegate at type initialization and keep it even if kak is
    ''' reassigned.
    ''' </summary>
    Friend Shared kak As Func(Of Object, GTA.Bone, Integer) = Function(p As Object, b As GTA.Bone) DirectCast(p, GTA.Ped).GetBoneIndex(b)
    Friend Shared BoneIndexCall As Func(Of Object, GTA.Bone, Integer) = kak
    Friend Shared GetIndexHandle As Func(Of Object, GTA.Bone, Integer) = kak
    Friend Shared IndexCall As Func(Of Object, GTA.Bone, Integer) = kak
    Friend Shared IndexOfCall As Func(Of Object, GTA.Bone, Integer) = kak
    ''' <summary>
    ''' Unlike the fields above, this takes a numeric bone index rather than a Bone value, and
    ''' returns that bone's world coordinates on the entity.
    ''' </summary>
    Friend Shared ResolveHandler As Func(Of GTA.Entity, Integer, GTA.Math.Vector3) = Function(e As GTA.Entity, i As Integer) e.GetBoneCoord(i)

    ''' <summary>
    ''' GetBoneIndex, GetIndex, IndexOf and kal are interchangeable: each invokes the given slot
    ''' with p and b unchanged.
    ''' </summary>
    Friend Shared Function GetBoneIndex(p As Object, b As GTA.Bone, slot As Func(Of Object, GTA.Bone, Integer)) As Integer
        Return slot(p, b)
    End Function

    Friend Shared Function GetIndex(p As Object, b As GTA.Bone, slot As Func(Of Object, GTA.Bone, Integer)) As Integer
        Return slot(p, b)
    End Function

    Friend Shared Function IndexOf(p As Object, b As GTA.Bone, slot As Func(Of Object, GTA.Bone, Integer)) As Integer
        Return slot(p, b)
    End Function

    Friend Shared Function kal(p As Object, b As GTA.Bone, slot As Func(Of Object, GTA.Bone, Integer)) As Integer
        Return slot(p, b)
    End Function

    ''' <summary>
    ''' Resolve is the only forwarder here that matches ResolveHandler's signature.
    ''' </summary>
    Friend Shared Function Resolve(e As GTA.Entity, boneIndex As Integer, slot As Func(Of GTA.Entity, Integer, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, boneIndex)
    End Function
End Class
