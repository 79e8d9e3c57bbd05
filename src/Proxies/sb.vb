''' <summary>Calls of the form (Entity, String) As Integer: a bone index by name.</summary>
Friend NotInheritable Class sb
    Friend Shared jtd As Func(Of GTA.Entity, String, Integer) = Function(e, n) e.GetBoneIndex(n)

    Friend Shared Function jte(e As GTA.Entity, bone As String, slot As Func(Of GTA.Entity, String, Integer)) As Integer
        Return slot(e, bone)
    End Function
End Class
