''' <summary>Calls of the form (AttackProfile, AttackProfile): the panel takes over a template.</summary>
Friend NotInheritable Class LinkHelper
    Friend Shared Attach As Action(Of Object, Object) = Sub(p, t) DirectCast(p, Game.Animation.AttackProfile).CopyFrom(DirectCast(t, Game.Animation.AttackProfile))

    Friend Shared Sub Invoke(profile As Object, template As Object, slot As Action(Of Object, Object))
        slot(profile, template)
    End Sub
End Class
