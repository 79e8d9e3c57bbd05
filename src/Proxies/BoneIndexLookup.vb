''' <summary>Calls of the form (Ped, Bone) As Integer: Ped.GetBoneIndex. BoneOffsets is another name for this class.</summary>
Friend NotInheritable Class BoneIndexLookup
    Friend Shared FindSlot As Func(Of Object, GTA.Bone, Integer) = Function(p As Object, b As GTA.Bone) DirectCast(p, GTA.Ped).GetBoneIndex(b)
    Friend Shared Token As Func(Of Object, GTA.Bone, Integer) = FindSlot

    Friend Shared Function Find(p As Object, b As GTA.Bone, slot As Func(Of Object, GTA.Bone, Integer)) As Integer
        Return slot(p, b)
    End Function

    Friend Shared Function GetOffset(p As Object, b As GTA.Bone, slot As Func(Of Object, GTA.Bone, Integer)) As Integer
        Return slot(p, b)
    End Function
End Class
