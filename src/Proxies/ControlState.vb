''' <summary>Calls of the form (controls) As Boolean: a control held this frame.</summary>
Friend NotInheritable Class ControlState
    Friend Shared DefaultTarget As Func(Of Game.Animation.controls, Boolean) = Function(c) Game.Animation.IsControlPressed(c)

    Friend Shared Function IsPressed(control As Game.Animation.controls, slot As Func(Of Game.Animation.controls, Boolean)) As Boolean
        Return slot(control)
    End Function
End Class
