''' <summary>Calls of the form (Global.Game.Animation.controls, Boolean).</summary>
Friend NotInheritable Class ol
    ''' <summary>
    ''' Calls Game.Animation.SetControlEnabled with control a and flag b.
    ''' </summary>
    Friend Shared jhz As Action(Of Global.Game.Animation.controls, Boolean) = Sub(a, b) Global.Game.Animation.SetControlEnabled(a, b)

    ''' <summary>
    ''' Forwards both arguments to slot.
    ''' </summary>
    Friend Shared Sub jia(a As Global.Game.Animation.controls, b As Boolean, slot As Action(Of Global.Game.Animation.controls, Boolean))
        slot(a, b)
    End Sub
End Class
