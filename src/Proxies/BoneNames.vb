''' <summary>Calls of the form (GTA.Entity, String) As Integer.</summary>
Friend NotInheritable Class BoneNames
    Friend Shared GetIndexHandler As Func(Of GTA.Entity, String, Integer) = Function(e, n) e.GetBoneIndex(n)

    Friend Shared Function GetIndex(e As GTA.Entity, boneName As String, slot As Func(Of GTA.Entity, String, Integer)) As Integer
        Return slot(e, boneName)
    End Function
End Class
