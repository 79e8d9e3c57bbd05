''' <summary>Calls of the form (String, Vector2, Vector2, Double, Color, Short, Short, Short, Double, Vector2): a texture file drawn on the screen.</summary>
Friend NotInheritable Class SpriteDrawer
    Friend Shared DrawSprite As Action(Of String, GTA.Math.Vector2, GTA.Math.Vector2, Double, System.Drawing.Color, Short, Short, Short, Double, GTA.Math.Vector2) = AddressOf Game.Animation.DrawTexture

    Friend Shared Sub Draw(file As String, position As GTA.Math.Vector2, size As GTA.Math.Vector2, rotation As Double, color As System.Drawing.Color, time As Short, index As Short, level As Short, aspectRatio As Double, center As GTA.Math.Vector2, slot As Action(Of String, GTA.Math.Vector2, GTA.Math.Vector2, Double, System.Drawing.Color, Short, Short, Short, Double, GTA.Math.Vector2))
        slot(file, position, size, rotation, color, time, index, level, aspectRatio, center)
    End Sub
End Class
