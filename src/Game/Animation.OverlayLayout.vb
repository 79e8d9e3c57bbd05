Imports System.Collections.Generic
Imports System.Drawing
Imports GTA
Imports GTA.Math

Namespace Game
    Partial Module Animation
        ''' <summary>
        ''' A box of text lines drawn for one frame at X, Y (0..1 of the screen, the box's top left;
        ''' the centre when drawn centred), on a dark background.
        ''' </summary>
        Public Class OverlayLayout
            Public X As Double
            Public Y As Double
            Public Lines As New List(Of String)
            Public TextScale As Single = 0.3F
            Public LineHeight As Double = 0.022
            Public Width As Double = 0.22

            Public Sub New(x As Double, y As Double)
                Me.X = x
                Me.Y = y
            End Sub

            ''' <summary>Draws the box and its lines this frame.</summary>
            Public Sub Draw(centered As Boolean)
                Dim height As Double = LineHeight * Lines.Count + 0.01
                Dim left As Double = X
                Dim top As Double = Y
                If centered Then
                    left = X - Width / 2
                    top = Y - height / 2
                End If
                Call New UIRectangle(New Point(CInt(left * UI.WIDTH), CInt(top * UI.HEIGHT)), New Size(CInt(Width * UI.WIDTH), CInt(height * UI.HEIGHT)), Color.FromArgb(150, 0, 0, 0)).Draw()
                For i As Integer = 0 To Lines.Count - 1
                    Dim at As New Point(CInt((left + 0.005) * UI.WIDTH), CInt((top + 0.005 + i * LineHeight) * UI.HEIGHT))
                    Call New UIText(Lines(i), at, TextScale, Color.White, GTA.Font.ChaletLondon, False).Draw()
                Next
            End Sub
        End Class
    End Module
End Namespace
