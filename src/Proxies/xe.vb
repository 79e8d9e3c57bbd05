''' <summary>Calls of the form (Entity, Integer) As Vector3: the world position of a bone.</summary>
Friend NotInheritable Class xe
    Friend Shared kiw As Func(Of GTA.Entity, Integer, GTA.Math.Vector3) = Function(e, i) e.GetBoneCoord(i)

    Friend Shared Function kix(e As GTA.Entity, bone As Integer, slot As Func(Of GTA.Entity, Integer, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, bone)
    End Function
End Class
