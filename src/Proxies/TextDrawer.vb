''' <summary>Calls of the form (String, Vector3, Vector2, Color, Boolean, Boolean, Double, Integer, Boolean): draws a text label at a world position.</summary>
Friend NotInheritable Class TextDrawer
    Friend Delegate Sub Text3DDrawer(text As String, position As GTA.Math.Vector3, screenOffset As GTA.Math.Vector2, color As System.Drawing.Color, centre As Boolean, outline As Boolean, scale As Double, font As Integer, dropShadow As Boolean)

    Friend Shared DrawHandler As Text3DDrawer = AddressOf Game.Animation.DrawText3D

    Friend Shared Sub Draw(text As String, position As GTA.Math.Vector3, screenOffset As GTA.Math.Vector2, color As System.Drawing.Color, centre As Boolean, outline As Boolean, scale As Double, font As Integer, dropShadow As Boolean, slot As Text3DDrawer)
        slot(text, position, screenOffset, color, centre, outline, scale, font, dropShadow)
    End Sub
End Class
