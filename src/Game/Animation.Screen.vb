Imports System.Collections.Generic
Imports System.Drawing
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    Partial Module Animation
#Region "Screen"
        ''' <summary>The normalized screen point (0..1) of a world position; Vector2.Zero when it is off screen.</summary>
        Public Function WorldToScreen(position As Vector3) As Vector2
            Dim x As New OutputArgument()
            Dim y As New OutputArgument()
            If [Function].Call(Of Boolean)(Hash._WORLD3D_TO_SCREEN2D, position.X, position.Y, position.Z, x, y) Then
                Return New Vector2(x.GetResult(Of Single)(), y.GetResult(Of Single)())
            End If
            Return Vector2.Zero
        End Function

        ''' <summary>
        ''' Draws a texture file for time ms at a normalized screen position and size (0..1): index is
        ''' the texture slot (several draws of one file coexist), level the draw order; center is the
        ''' point of the texture (0..1) that sits at position, aspectRatio scales its width.
        ''' </summary>
        Public Sub DrawTexture(file As String, position As Vector2, size As Vector2, rotation As Double, color As Color, time As Short, index As Short, level As Short, aspectRatio As Double, center As Vector2)
            If String.IsNullOrEmpty(file) Then Return
            Dim at As New Point(CInt(position.X * UI.WIDTH), CInt(position.Y * UI.HEIGHT))
            Dim width As Double = size.X * UI.WIDTH * If(aspectRatio > 0, aspectRatio, 1.0)
            Dim extent As New Size(CInt(width), CInt(size.Y * UI.HEIGHT))
            UI.DrawTexture(file, index, level, time, at, New PointF(center.X, center.Y), extent, CSng(rotation), color)
        End Sub

        ''' <summary>Fades the screen out (fadeOut) or back in over duration ms.</summary>
        Public Sub FadeScreen(fadeOut As Boolean, duration As Integer)
            If fadeOut Then
                [Function].Call(Hash.DO_SCREEN_FADE_OUT, duration)
            Else
                [Function].Call(Hash.DO_SCREEN_FADE_IN, duration)
            End If
        End Sub

        ''' <summary>Moves current towards target by amount (0..1) on every channel, alpha included.</summary>
        Public Sub LerpColor(target As Color, ByRef current As Color, amount As Double)
            Dim t As Double = System.Math.Max(0.0, System.Math.Min(1.0, amount))
            current = Color.FromArgb(CInt(current.A + (CInt(target.A) - current.A) * t), CInt(current.R + (CInt(target.R) - current.R) * t), CInt(current.G + (CInt(target.G) - current.G) * t), CInt(current.B + (CInt(target.B) - current.B) * t))
        End Sub
#End Region

#Region "Input"
        Private Const INPUT_FRONTEND_ACCEPT As Integer = 201
        Private Const INPUT_FRONTEND_X As Integer = 203
        Private Const INPUT_FRONTEND_RB As Integer = 206

        ''' <summary>True when the last input came from a gamepad rather than keyboard and mouse.</summary>
        Public Function IsUsingGamepad() As Boolean
            Return Not [Function].Call(Of Boolean)(Hash._GET_LAST_INPUT_METHOD, 2)
        End Function

        ''' <summary>The gamepad combo that toggles the mod's menu: RB held and X pressed.</summary>
        Public Function IsMenuComboJustPressed() As Boolean
            Return [Function].Call(Of Boolean)(Hash.IS_DISABLED_CONTROL_PRESSED, 2, INPUT_FRONTEND_RB) AndAlso [Function].Call(Of Boolean)(Hash.IS_DISABLED_CONTROL_JUST_PRESSED, 2, INPUT_FRONTEND_X)
        End Function

        ''' <summary>The gamepad's accept button was just pressed.</summary>
        Public Function IsAcceptJustPressed() As Boolean
            Return [Function].Call(Of Boolean)(Hash.IS_DISABLED_CONTROL_JUST_PRESSED, 2, INPUT_FRONTEND_ACCEPT)
        End Function
#End Region

#Region "Odds and ends"
        ''' <summary>True with a chance of one in n.</summary>
        Public Function OneIn(n As Integer) As Boolean
            If n <= 1 Then Return True
            Return Rng.Next(n) = 0
        End Function

        ''' <summary>The cash of a story character (0..2; -1 is the one being played).</summary>
        Public Function GetMoney(character As Integer) As Integer
            Dim stat As Integer = MoneyStat(character)
            Dim value As New OutputArgument()
            [Function].Call(Hash.STAT_GET_INT, stat, value, -1)
            Return value.GetResult(Of Integer)()
        End Function

        ''' <summary>Sets the cash of a story character (0..2; -1 is the one being played).</summary>
        Public Sub SetMoney(amount As Integer, character As Integer)
            [Function].Call(Hash.STAT_SET_INT, MoneyStat(character), amount, True)
        End Sub

        Private Function MoneyStat(character As Integer) As Integer
            If character < 0 OrElse character > 2 Then
                Select Case CType(GTA.Game.Player.Character.Model.Hash, PedHash)
                    Case PedHash.Franklin : character = 1
                    Case PedHash.Trevor : character = 2
                    Case Else : character = 0
                End Select
            End If
            Return [Function].Call(Of Integer)(Hash.GET_HASH_KEY, "SP" & character & "_TOTAL_CASH")
        End Function

        ''' <summary>Asks the game to load the collision around position (before something is placed there).</summary>
        Public Sub LoadCollisionAt(position As Vector3)
            [Function].Call(Hash.REQUEST_COLLISION_AT_COORD, position.X, position.Y, position.Z)
        End Sub

        ''' <summary>Requests an anim dictionary ahead of use; wait blocks (up to a second) until it is loaded.</summary>
        Public Sub PreloadAnimDict(dict As String, wait As Boolean, keepLoaded As Boolean)
            If wait Then
                LoadAnimDict(dict)
            Else
                [Function].Call(Hash.REQUEST_ANIM_DICT, dict)
            End If
            If keepLoaded AndAlso Not PreloadedDicts.Contains(dict) Then PreloadedDicts.Add(dict)
        End Sub

        ''' <summary>The dictionaries kept loaded; they are requested again whenever the game dropped them.</summary>
        Private ReadOnly PreloadedDicts As New List(Of String)

        Private Sub KeepDictsLoaded()
            For Each dict As String In PreloadedDicts
                If Not [Function].Call(Of Boolean)(Hash.HAS_ANIM_DICT_LOADED, dict) Then [Function].Call(Hash.REQUEST_ANIM_DICT, dict)
            Next
        End Sub

        ''' <summary>The particle assets the effect helpers have asked for.</summary>
        Private ReadOnly EffectAssets As New List(Of String)

        ''' <summary>Requests again every particle asset the effects use; True once they are all loaded.</summary>
        Public Function EffectsLoaded() As Boolean
            Dim loaded As Boolean = True
            For Each asset As String In EffectAssets.ToArray()
                If Not LoadEffectAsset(asset) Then loaded = False
            Next
            Return loaded
        End Function
#End Region
    End Module
End Namespace
