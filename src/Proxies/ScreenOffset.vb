''' <summary>Calls of the form (Vector2, Vector2) As Vector2.</summary>
Friend NotInheritable Class ScreenOffset
    ''' <summary>
    ''' Adds the vectors component by component: (0.5, 0.5) plus (0.1, -0.05) gives (0.6, 0.45).
    ''' </summary>
    Friend Shared Offset As Func(Of GTA.Math.Vector2, GTA.Math.Vector2, GTA.Math.Vector2) = Function(a, b) a + b

    ''' <summary>
    ''' Runs the slot it is given, not Offset.
    ''' </summary>
    Friend Shared Function Apply(a As GTA.Math.Vector2, b As GTA.Math.Vector2, slot As Func(Of GTA.Math.Vector2, GTA.Math.Vector2, GTA.Math.Vector2)) As GTA.Math.Vector2
        Return slot(a, b)
    End Function
End Class
