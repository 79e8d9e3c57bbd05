' Part of the stand-in for the game's script host API (v2): GTA.UI (notifications, subtitles, help
' text, textures), UIText, UIRectangle and Font. What a player would see goes to the stand-in's log.
Imports System.Drawing
Imports GTA.Math

Namespace GTA
    Public NotInheritable Class UI
        Private Sub New()
        End Sub

        Public Const WIDTH As Integer = 1280
        Public Const HEIGHT As Integer = 720

        Public Shared Function Notify(message As String) As Notification
            Return Notify(message, False)
        End Function

        ''' <summary>
        ''' The blinking argument is ignored here, while in the library it makes the notification
        ''' flash.
        ''' </summary>
        Public Shared Function Notify(message As String, blinking As Boolean) As Notification
            StandIn.Log("notify", message)
            Return New Notification()
        End Function

        Public Shared Sub ShowSubtitle(message As String)
            ShowSubtitle(message, 2500)
        End Sub

        Public Shared Sub ShowSubtitle(message As String, duration As Integer)
            StandIn.Log("subtitle", message & " (" & duration & " ms)")
        End Sub

        Public Shared Sub ShowHelpMessage(message As String)
            ShowHelpMessage(message, 5000, True)
        End Sub

        Public Shared Sub ShowHelpMessage(message As String, sound As Boolean)
            ShowHelpMessage(message, 5000, sound)
        End Sub

        Public Shared Sub ShowHelpMessage(message As String, duration As Integer)
            ShowHelpMessage(message, duration, True)
        End Sub

        Public Shared Sub ShowHelpMessage(message As String, duration As Integer, sound As Boolean)
            StandIn.Log("help", message & " (" & duration & " ms" & If(sound, ", beep", "") & ")")
        End Sub

        Public Shared Sub DrawTexture(filename As String, index As Integer, level As Integer, time As Integer, pos As Point, size As Size)
            DrawTexture(filename, index, level, time, pos, New PointF(0, 0), size, 0, Color.White)
        End Sub

        Public Shared Sub DrawTexture(filename As String, index As Integer, level As Integer, time As Integer, pos As Point, center As PointF, size As Size, rotation As Single, color As Color)
            StandIn.Log("sprite", filename & " #" & index & " at " & pos.X & "," & pos.Y & " size " & size.Width & "x" & size.Height & " rotation " & rotation.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & World.ColorText(color) & " (" & time & " ms)")
        End Sub

        ''' <summary>Where a world position shows on the 1280x720 screen (seen from the gameplay camera).</summary>
        Public Shared Function WorldToScreen(position As Vector3) As Point
            ' The library projects through whichever camera is rendering and returns (0,0) for any
            ' point off screen. This stub always projects through its derived gameplay camera,
            ' even while World.RenderingCamera is set, and returns (0,0) only for points behind
            ' it, so a point off to the side gives coordinates outside 0–1280 or 0–720.
            Dim cam As Vector3 = GameplayCamera.Position
            Dim fwd As Vector3 = GameplayCamera.Direction
            Dim d As Vector3 = position - cam
            Dim depth As Single = Vector3.Dot(d, fwd)
            If depth <= 0.01F Then Return New Point(0, 0)
            Dim right As Vector3 = Vector3.Normalize(Vector3.Cross(fwd, Vector3.WorldUp))
            Dim up As Vector3 = Vector3.Cross(right, fwd)
            Dim f As Single = CSng(1 / System.Math.Tan(GameplayCamera.FieldOfView * System.Math.PI / 360))
            Dim x As Single = Vector3.Dot(d, right) / depth * f, y As Single = Vector3.Dot(d, up) / depth * f
            Return New Point(CInt(WIDTH / 2 + x * HEIGHT / 2), CInt(HEIGHT / 2 - y * HEIGHT / 2))
        End Function
    End Class

    Public NotInheritable Class Notification
        Friend Sub New()
        End Sub

    End Class

    Public Enum Font
        ChaletLondon = 0
        HouseScript = 1
        Monospace = 2
        ChaletComprimeCologne = 4
        Pricedown = 7
    End Enum

    Public Class UIText
        Public Property Enabled As Boolean = True
        Public Property Caption As String
        Public Property Position As Point
        Public Property Scale As Single
        Public Property Color As Color = Color.WhiteSmoke
        Public Property Font As Font = Font.ChaletLondon
        Public Property Centered As Boolean
        Public Property Shadow As Boolean
        Public Property Outline As Boolean

        Public Sub New(caption As String, position As Point, scale As Single)
            Me.Caption = caption
            Me.Position = position
            Me.Scale = scale
        End Sub

        Public Sub New(caption As String, position As Point, scale As Single, color As Color)
            Me.New(caption, position, scale)
            Me.Color = color
        End Sub

        Public Sub New(caption As String, position As Point, scale As Single, color As Color, font As Font, centered As Boolean)
            Me.New(caption, position, scale, color)
            Me.Font = font
            Me.Centered = centered
        End Sub

        Public Sub New(caption As String, position As Point, scale As Single, color As Color, font As Font, centered As Boolean, shadow As Boolean, outline As Boolean)
            Me.New(caption, position, scale, color, font, centered)
            Me.Shadow = shadow
            Me.Outline = outline
        End Sub

        Public Sub Draw()
            Draw(Size.Empty)
        End Sub

        ''' <summary>
        ''' Shadow and Outline are neither drawn nor logged here, while the library renders them.
        ''' </summary>
        Public Sub Draw(offset As Size)
            If Not Enabled Then Return
            StandIn.Log("text", """" & Caption & """ at " & (Position.X + offset.Width) & "," & (Position.Y + offset.Height) & " scale " & Scale.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Font.ToString() & " " & World.ColorText(Color) & If(Centered, " centred", ""))
        End Sub
    End Class

    Public Class UIRectangle
        Public Property Enabled As Boolean = True
        Public Property Position As Point
        Public Property Size As Size
        Public Property Color As Color = Color.Transparent

        Public Sub New()
            Me.New(Point.Empty, New Size(UI.WIDTH, UI.HEIGHT), Color.Transparent)
        End Sub

        Public Sub New(position As Point, size As Size)
            Me.New(position, size, Color.Transparent)
        End Sub

        Public Sub New(position As Point, size As Size, color As Color)
            Me.Position = position
            Me.Size = size
            Me.Color = color
        End Sub

        Public Sub Draw()
            Draw(Size.Empty)
        End Sub

        Public Sub Draw(offset As Size)
            If Not Enabled Then Return
            StandIn.Log("rect", (Position.X + offset.Width) & "," & (Position.Y + offset.Height) & " size " & Size.Width & "x" & Size.Height & " " & World.ColorText(Color))
        End Sub
    End Class
End Namespace
