''' <summary>Calls of the form (Vector3) As Vector2: a world position on the screen (0..1).</summary>
Friend NotInheritable Class ScreenHelper
    Friend Shared Project As Func(Of GTA.Math.Vector3, GTA.Math.Vector2) = AddressOf Game.Animation.WorldToScreen

    Friend Shared Function WorldToScreen(position As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector2)) As GTA.Math.Vector2
        Return slot(position)
    End Function

    Friend Shared Function WorldToScreen(position As GTA.Math.Vector3) As GTA.Math.Vector2
        Return Project(position)
    End Function
End Class
