''' <summary>Calls of the form (Entity, Entity, Boolean): Entity.SetNoCollision(Entity, Boolean).</summary>
Friend NotInheritable Class CollisionRules
    ''' <summary>
    ''' Has the same shape as CollisionControl.NoCollisionCall: SetNoCollision runs on a, with b and
    ''' t passed through. The two classes' delegates are interchangeable.
    ''' </summary>
    Friend Shared SetCollisionHandler As Action(Of GTA.Entity, GTA.Entity, Boolean) = Sub(a As GTA.Entity, b As GTA.Entity, t As Boolean) a.SetNoCollision(b, t)
    ''' <summary>
    ''' Takes SetCollisionHandler's reference at start-up. Reassigning either field later does not
    ''' update the other.
    ''' </summary>
    Friend Shared SetNoCollisionToken As Action(Of GTA.Entity, GTA.Entity, Boolean) = SetCollisionHandler

    Friend Shared Sub SetCollision(a As GTA.Entity, b As GTA.Entity, toggle As Boolean, slot As Action(Of GTA.Entity, GTA.Entity, Boolean))
        slot(a, b, toggle)
    End Sub

    Friend Shared Sub SetNoCollision(a As GTA.Entity, b As GTA.Entity, toggle As Boolean, slot As Action(Of GTA.Entity, GTA.Entity, Boolean))
        slot(a, b, toggle)
    End Sub
End Class
