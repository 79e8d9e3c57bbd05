''' <summary>Calls of the form (AttackProfile, Integer).</summary>
Friend NotInheritable Class OrderHelper
    ''' <summary>
    ''' DirectCast makes any object that is not an AttackProfile throw InvalidCastException.
    ''' </summary>
    Friend Shared SetOrder As Action(Of Object, Integer) = Sub(p, o) DirectCast(p, Game.Animation.AttackProfile).SetOrder(o)

    ''' <summary>
    ''' Calls the passed slot, not SetOrder.
    ''' </summary>
    Friend Shared Sub Invoke(profile As Object, order As Integer, slot As Action(Of Object, Integer))
        slot(profile, order)
    End Sub
End Class
