''' <summary>Calls of the form (GTA.Ped, GTA.Bone) As Integer.</summary>
Friend NotInheritable Class BoneIndex
    ''' <summary>
    ''' GetTarget, Lookup and Target copy this delegate when the class initializes, so reassigning
    ''' GetIndexToken later does not change them.
    ''' </summary>
    Friend Shared GetIndexToken As Func(Of GTA.Ped, GTA.Bone, Integer) = Function(p, b) p.GetBoneIndex(b)
    Friend Shared GetTarget As Func(Of GTA.Ped, GTA.Bone, Integer) = GetIndexToken
    Friend Shared Lookup As Func(Of GTA.Ped, GTA.Bone, Integer) = GetIndexToken
    Friend Shared Target As Func(Of GTA.Ped, GTA.Bone, Integer) = GetIndexToken

    ''' <summary>
    ''' [Get], GetIndex and Invoke each forward to the slot passed in. The brackets let the keyword
    ''' Get serve as a method name.
    ''' </summary>
    Friend Shared Function [Get](ped As GTA.Ped, bone As GTA.Bone, slot As Func(Of GTA.Ped, GTA.Bone, Integer)) As Integer
        Return slot(ped, bone)
    End Function

    Friend Shared Function GetIndex(ped As GTA.Ped, bone As GTA.Bone, slot As Func(Of GTA.Ped, GTA.Bone, Integer)) As Integer
        Return slot(ped, bone)
    End Function

    Friend Shared Function Invoke(ped As GTA.Ped, bone As GTA.Bone, slot As Func(Of GTA.Ped, GTA.Bone, Integer)) As Integer
        Return slot(ped, bone)
    End Function
End Class
