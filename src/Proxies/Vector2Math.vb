''' <summary>Calls of the form (Vector2, Single) As Vector2.</summary>
Friend NotInheritable Class Vector2Math
    Friend Shared Multiply As Func(Of GTA.Math.Vector2, Single, GTA.Math.Vector2) = Function(v, s) v * s

    Friend Shared Function Scale(v As GTA.Math.Vector2, s As Single, slot As Func(Of GTA.Math.Vector2, Single, GTA.Math.Vector2)) As GTA.Math.Vector2
        Return slot(v, s)
    End Function
End Class
