''' <summary>Calls of the form (GTA.Ped, GTA.Bone) As Integer.</summary>
Friend NotInheritable Class BoneResolver
    Friend Shared GetIndexHandler As Func(Of GTA.Ped, GTA.Bone, Integer) = Function(p, b) p.GetBoneIndex(b)

    Friend Shared Function GetIndex(ped As GTA.Ped, bone As GTA.Bone, slot As Func(Of GTA.Ped, GTA.Bone, Integer)) As Integer
        Return slot(ped, bone)
    End Function
End Class
