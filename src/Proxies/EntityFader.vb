''' <summary>Calls of the form (Entity, Integer, Boolean): Game.Animation.DeleteAfter, the mod's timed clean-up of an entity.</summary>
Friend NotInheritable Class EntityFader
    Friend Shared Target As Action(Of GTA.Entity, Integer, Boolean) = AddressOf Global.Game.Animation.DeleteAfter
    Friend Shared FadeTarget As Action(Of GTA.Entity, Integer, Boolean) = Target

    Friend Shared Sub Invoke(entity As GTA.Entity, ms As Integer, delete As Boolean, slot As Action(Of GTA.Entity, Integer, Boolean))
        slot(entity, ms, delete)
    End Sub

    Friend Shared Sub Fade(entity As GTA.Entity, ms As Integer, delete As Boolean, slot As Action(Of GTA.Entity, Integer, Boolean))
        slot(entity, ms, delete)
    End Sub

    ''' <summary>The call site that names no slot (PedBehaviorScript.89.vb) goes through Target.</summary>
    Friend Shared Sub FadeOut(entity As GTA.Entity, ms As Integer, delete As Boolean)
        Target(entity, ms, delete)
    End Sub
End Class
