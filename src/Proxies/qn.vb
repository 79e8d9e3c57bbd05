''' <summary>Calls of the form (Entity, Entity, Integer): attach to a bone of another entity.</summary>
Friend NotInheritable Class qn
    Friend Shared jpp As Action(Of GTA.Entity, GTA.Entity, Integer) = Sub(e, t, b) e.AttachTo(t, b)

    Friend Shared Sub jpq(e As GTA.Entity, target As GTA.Entity, bone As Integer, slot As Action(Of GTA.Entity, GTA.Entity, Integer))
        slot(e, target, bone)
    End Sub
End Class
