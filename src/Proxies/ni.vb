''' <summary>Calls of the form (controls, Boolean) As Boolean: Game.Animation.IsControlJustPressed(control, evenIfDisabled).</summary>
Friend NotInheritable Class ni
    ''' <summary>
    ''' Binds Game.Animation.IsControlJustPressed directly, passing evenIfDisabled as its second
    ''' argument.
    ''' </summary>
    Friend Shared jcz As Func(Of Global.Game.Animation.controls, Boolean, Boolean) = AddressOf Global.Game.Animation.IsControlJustPressed

    ''' <summary>
    ''' Returns the slot's Boolean.
    ''' </summary>
    Friend Shared Function jdc(control As Global.Game.Animation.controls, evenIfDisabled As Boolean, slot As Func(Of Global.Game.Animation.controls, Boolean, Boolean)) As Boolean
        Return slot(control, evenIfDisabled)
    End Function
End Class
