''' <summary>Calls of the form (GTA.Entity, GTA.Entity, Boolean).</summary>
Friend NotInheritable Class EntityLink
    ''' <summary>
    ''' Op calls SetNoCollision on a, passing b and t in that order. Apply forwards its three values
    ''' to the slot unchanged.
    ''' </summary>
    Friend Shared Op As Action(Of GTA.Entity, GTA.Entity, Boolean) = Sub(a, b, t) a.SetNoCollision(b, t)

    Friend Shared Sub Apply(a As GTA.Entity, b As GTA.Entity, toggle As Boolean, slot As Action(Of GTA.Entity, GTA.Entity, Boolean))
        slot(a, b, toggle)
    End Sub
End Class
