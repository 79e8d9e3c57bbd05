''' <summary>Calls of the form (GTA.Entity, GTA.Entity, Boolean).</summary>
Friend NotInheritable Class CollisionControl
    ''' <summary>
    ''' SetNoCollision is called on the first entity with the second as argument, so swapping a and
    ''' b changes which entity receives the call.
    ''' </summary>
    Friend Shared NoCollisionCall As Action(Of GTA.Entity, GTA.Entity, Boolean) = Sub(a, b, t) a.SetNoCollision(b, t)
    Friend Shared Token As Action(Of GTA.Entity, GTA.Entity, Boolean) = NoCollisionCall

    ''' <summary>
    ''' SetCollision and SetNoCollision are identical, so the method name chosen does not change the
    ''' effect.
    ''' </summary>
    Friend Shared Sub SetCollision(a As GTA.Entity, b As GTA.Entity, toggle As Boolean, slot As Action(Of GTA.Entity, GTA.Entity, Boolean))
        slot(a, b, toggle)
    End Sub

    Friend Shared Sub SetNoCollision(a As GTA.Entity, b As GTA.Entity, toggle As Boolean, slot As Action(Of GTA.Entity, GTA.Entity, Boolean))
        slot(a, b, toggle)
    End Sub
End Class
