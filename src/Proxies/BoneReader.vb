''' <summary>Calls of the form (GTA.Ped, GTA.Bone) As GTA.Math.Vector3.</summary>
Friend NotInheritable Class BoneReader
    ''' <summary>
    ''' Returns the world position of a bone on a Ped, looked up by Bone value. The seven fields
    ''' below copy this delegate at type initialization, so reassigning BonePositionFunc later
    ''' leaves them pointing at this original lambda.
    ''' </summary>
    Friend Shared BonePositionFunc As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3) = Function(p, b) p.GetBoneCoord(b)
    Friend Shared BonePositionHandler As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3) = BonePositionFunc
    Friend Shared BonePositionSlot As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3) = BonePositionFunc
    Friend Shared GetBonePositionHandle As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3) = BonePositionFunc
    Friend Shared GetPositionSlot As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3) = BonePositionFunc
    Friend Shared Op As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3) = BonePositionFunc
    Friend Shared Target As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3) = BonePositionFunc
    Friend Shared jmh As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3) = BonePositionFunc

    ''' <summary>
    ''' GetBonePosition, GetPosition, Invoke, Read and jmi differ only in name: each passes ped and
    ''' bone to slot and returns the vector it produces. None checks for Nothing, so a Nothing slot,
    ''' or a Nothing ped given to these lambdas, throws NullReferenceException.
    ''' </summary>
    Friend Shared Function GetBonePosition(ped As GTA.Ped, bone As GTA.Bone, slot As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(ped, bone)
    End Function

    Friend Shared Function GetPosition(ped As GTA.Ped, bone As GTA.Bone, slot As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(ped, bone)
    End Function

    Friend Shared Function Invoke(ped As GTA.Ped, bone As GTA.Bone, slot As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(ped, bone)
    End Function

    Friend Shared Function Read(ped As GTA.Ped, bone As GTA.Bone, slot As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(ped, bone)
    End Function

    Friend Shared Function jmi(ped As GTA.Ped, bone As GTA.Bone, slot As Func(Of GTA.Ped, GTA.Bone, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(ped, bone)
    End Function
End Class
