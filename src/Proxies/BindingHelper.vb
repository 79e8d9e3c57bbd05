''' <summary>Calls of the form (AttackProfile, Object): the owner and the ini of the attack panel.</summary>
Friend NotInheritable Class BindingHelper
    Friend Shared AssignOwner As Action(Of Object, Object) = Sub(p, o) DirectCast(p, Game.Animation.AttackProfile).SetOwner(o)
    Friend Shared AssignIni As Action(Of Object, Object) = Sub(p, i) DirectCast(p, Game.Animation.AttackProfile).BindIni(DirectCast(i, IniStorage.IniFile))

    Friend Shared Sub Invoke(profile As Object, value As Object, slot As Action(Of Object, Object))
        slot(profile, value)
    End Sub
End Class
