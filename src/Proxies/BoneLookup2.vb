''' <summary>Calls of the form (Ped, Integer) As Integer: Ped.GetBoneIndex with the bone id given as a number.</summary>
Friend NotInheritable Class BoneLookup2
    ''' <summary>
    ''' The Integer bone id is converted to the Bone enum without a range check. A number that
    ''' matches no defined Bone member is still passed on to GetBoneIndex.
    ''' </summary>
    Friend Shared kis As Func(Of GTA.Ped, Integer, Integer) = Function(p As GTA.Ped, b As Integer) p.GetBoneIndex(CType(b, GTA.Bone))
    Friend Shared BoneIndexCall As Func(Of GTA.Ped, Integer, Integer) = kis
    Friend Shared GetIndexHandler As Func(Of GTA.Ped, Integer, Integer) = kis

    ''' <summary>
    ''' GetBoneIndex, GetIndex and kit each call slot(p, b) directly. The conversion above happens
    ''' only when slot is kis or one of its two aliases.
    ''' </summary>
    Friend Shared Function GetBoneIndex(p As GTA.Ped, b As Integer, slot As Func(Of GTA.Ped, Integer, Integer)) As Integer
        Return slot(p, b)
    End Function

    Friend Shared Function GetIndex(p As GTA.Ped, b As Integer, slot As Func(Of GTA.Ped, Integer, Integer)) As Integer
        Return slot(p, b)
    End Function

    Friend Shared Function kit(p As GTA.Ped, b As Integer, slot As Func(Of GTA.Ped, Integer, Integer)) As Integer
        Return slot(p, b)
    End Function
End Class
