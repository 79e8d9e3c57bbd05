''' <summary>Calls of the form (Entity, String) As Vector3: Entity.GetBoneCoord(boneName). adb is another name for this class.</summary>
Friend NotInheritable Class BonePositions
    Friend Shared lga As Func(Of Object, String, GTA.Math.Vector3) = Function(e As Object, name As String) DirectCast(e, GTA.Entity).GetBoneCoord(name)
    Friend Shared BonePosition As Func(Of Object, String, GTA.Math.Vector3) = lga

    Friend Shared Function lgb(e As Object, name As String, slot As Func(Of Object, String, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, name)
    End Function

    Friend Shared Function Invoke(e As Object, name As String, slot As Func(Of Object, String, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, name)
    End Function
End Class
