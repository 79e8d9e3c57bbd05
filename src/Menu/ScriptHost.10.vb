Imports System.Drawing
Imports System.Windows.Forms
Imports GTA.Math

Namespace Menu
    Partial Public Class ScriptHost

        ''' <summary>
        ''' A menu with one empty page titled after the menu. Its owner draws it every tick
        ''' (DrawDescriptions) and passes its keys to HandleKey.
        ''' </summary>
        Public Sub New(title As String, freezePlayer As Boolean, rememberSelection As Boolean, showTitle As Boolean)
            Diagnostics2.iad(Diagnostics2.hzj)
            Diagnostics2.iad(Diagnostics2.hzk)
            Source = title
            IsReadOnly = freezePlayer
            IsLocked = rememberSelection
            IsSelected = showTitle
            IsVisible = True
            IsWrapping = True
            Width = 0.25
            MinWidth = 1
            MinHeight = 0.9
            Lines = New List(Of MenuPage)
            Labels = New List(Of MenuItem)
            Labels2 = New List(Of String)
            _hiddenSections = New List(Of MenuPage)
            ' The saved page and row are read back once, on the first frame the menu is shown.
            _isDirtyCache = True
            BuildLines()
        End Sub

        Friend Shared Function gmz(list As Object) As Integer
            Return CType(list, List(Of MenuPage)).Count
        End Function

        Friend Shared Function gna(list As Object) As Integer
            Return CType(list, List(Of MenuItem)).Count
        End Function

        Friend Shared Sub gnc(list As Object)
            CType(list, List(Of MenuPage)).Clear()
        End Sub

        Friend Shared Sub gnd(list As Object)
            CType(list, List(Of MenuItem)).Clear()
        End Sub

        ''' <summary>
        ''' Adds a row to the last page (or at index on it) and returns it.
        ''' </summary>
        Public Function AddItem(caption As String, text As String, Optional value As String = "", Optional index As Integer = -1, Optional localize As Boolean = False, Optional payload As Object = Nothing, Optional disabled As Boolean = False) As MenuItem
            Dim item As New MenuItem(Me, caption, text, localize)
            item.Value = value
            item.Payload = payload
            item.IsSelected = disabled
            Dim page As MenuPage = DirectCast(LastLine, MenuPage)
            If index < 0 OrElse index > page.Items.Count Then
                page.Items.Add(item)
            Else
                page.Items.Insert(index, item)
            End If
            Labels.Add(item)
            Return item
        End Function

        ''' <summary>
        ''' One key for the shown menu: Up/Down (NumPad8/2) move the row, Left/Right (NumPad4/6
        ''' while HasItems) change the page, NumPad5/Enter select, NumPad0/Backspace close it and
        ''' open its parent, NumPad4/6 otherwise change the row's value.
        ''' </summary>
        Public Function HandleKey(key As Keys) As menuResult
            If Not IsMultiSelect OrElse Not IsMenuActive() Then
                Return menuResult.none
            End If
            Dim page As MenuPage = DirectCast(CurrentLine, MenuPage)
            Select Case key
                Case Keys.Up, Keys.NumPad8
                    page.SelectedIndex -= 1
                    If page.SelectedIndex < 0 Then
                        HandleKeyDown(key)
                    End If
                    UpdateSelection(False)
                    Return menuResult.navigate
                Case Keys.Down, Keys.NumPad2
                    page.SelectedIndex += 1
                    If page.SelectedIndex > page.Items.Count - 1 Then
                        HandleKeyPress(key)
                    End If
                    UpdateSelection(True)
                    Return menuResult.navigate
                Case Keys.NumPad5, Keys.Return
                    Dim item As MenuItem = GetSelectedOption()
                    If item Is Nothing OrElse item.IsSelected Then
                        Return menuResult.none
                    End If
                    Return item.SelectAction
                Case Keys.NumPad0, Keys.Back
                    SaveSelection()
                    If Payload IsNot Nothing Then
                        DirectCast(Payload, ScriptHost).RestoreSelection()
                    End If
                    Return menuResult.navigate
            End Select
            If key = Keys.Left OrElse (HasItems AndAlso key = Keys.NumPad4) Then
                HandleKeyDown(key)
                UpdateSelection(False)
                Return menuResult.navigate
            ElseIf key = Keys.Right OrElse (HasItems AndAlso key = Keys.NumPad6) Then
                HandleKeyPress(key)
                UpdateSelection(True)
                Return menuResult.navigate
            ElseIf key = Keys.NumPad4 Then
                Return menuResult.valuesDec
            ElseIf key = Keys.NumPad6 Then
                Return menuResult.valuesInc
            End If
            Return menuResult.none
        End Function

        ''' <summary>
        ''' Input is taken neither within 200 ms of a prompt nor of a box that stamped CreatedAt,
        ''' so the key that closed it does not act on the menu.
        ''' </summary>
        Private Function IsMenuActive() As Boolean
            Return Not IsRecentlyUpdated() AndAlso Now.Subtract(CreatedAt).TotalMilliseconds > 200
        End Function

        ''' <summary>
        ''' Keeps the phone from opening on the arrow keys the menu reads this frame.
        ''' </summary>
        Private Sub ProcessInput()
            ' 27 is INPUT_PHONE.
            GTA.Native.Function.Call(GTA.Native.Hash.DISABLE_CONTROL_ACTION, 0, 27, True)
        End Sub

        Private Shared Sub WriteIniValue(ini As Object, section As String, key As String, value As String)
            DirectCast(ini, IniStorage.IniFile).WriteString(key, section, value)
        End Sub

        Private Shared Function ReadIniValue(ini As Object, section As String, key As String, defaultValue As Integer, Optional writeDefault As Boolean = True) As Integer
            Return DirectCast(ini, IniStorage.IniFile).ReadInt(key, section, defaultValue, writeDefault)
        End Function

        ''' <summary>
        ''' Gathers the rows of every page again into Labels.
        ''' </summary>
        Friend Sub RebuildPages()
            gnd(Labels)
            For Each page As MenuPage In Lines
                Labels.AddRange(page.Items)
            Next
        End Sub

        ''' <summary>
        ''' Brings each page's row into range and the page counter up to date.
        ''' </summary>
        Private Sub UpdatePageIndices()
            For Each page As MenuPage In Lines
                If page.SelectedIndex > page.Items.Count - 1 Then
                    page.SelectedIndex = Math.Max(0, page.Items.Count - 1)
                End If
            Next
            If Lines.Count > 1 Then
                _message = HashLookup.iaj(48678, HashLookup.iag) & CStr(Lines.IndexOf(DirectCast(CurrentLine, MenuPage)) + 1) & HashLookup.iaj(48696, HashLookup.iag) & CStr(Lines.Count) & HashLookup.iaj(21822, HashLookup.iag)
            Else
                _message = ""
            End If
        End Sub

        ''' <summary>
        ''' True on the frame the control went down. With enabledOnly False a control that the
        ''' menu disabled this frame (DisableCellphoneControls) still counts.
        ''' </summary>
        Private Shared Function IsControlJustPressed(control As Global.Game.Animation.controls, Optional enabledOnly As Boolean = False) As Boolean
            Return Global.Game.Animation.IsControlJustPressed(control, Not enabledOnly)
        End Function

        Private Shared Function IsControlPressed(control As Global.Game.Animation.controls) As Boolean
            Return Global.Game.Animation.IsControlPressed(control)
        End Function

        Private Shared Sub SetControlEnabled(control As Global.Game.Animation.controls, enabled As Boolean)
            Global.Game.Animation.SetControlEnabled(control, enabled)
        End Sub

        Private Shared Sub ShowSubtitle(text As Object, duration As Integer)
            GTA.UI.ShowSubtitle(CStr(text), duration)
        End Sub

        Private Shared Sub SetPlayerControl(enabled As Boolean)
            GTA.Game.Player.CanControlCharacter = enabled
        End Sub

        ''' <summary>
        ''' The screen width (0..1) of the longest line at the given text scale.
        ''' </summary>
        Private Shared Function MeasureLinesWidth(textLines As List(Of String), scale As Double) As Double
            Dim longest As Integer = 0
            For Each line As String In textLines
                longest = Math.Max(longest, Len(line))
            Next
            Return longest * scale * 0.031
        End Function

        ''' <summary>
        ''' Draws an image file for time ms; position and size are in screen units (0..1) of the
        ''' 1280x720 UI, size multiplied by scale, centre relative to the image.
        ''' </summary>
        Private Shared Sub DrawSprite(file As Object, position As Vector2, size As Vector2, rotation As Integer, tint As Color, time As Integer, index As Integer, level As Integer, scale As Integer, centre As Vector2)
            GTA.UI.DrawTexture(CStr(file), index, level, time, New Point(CInt(position.X * 1280), CInt(position.Y * 720)), New PointF(centre.X, centre.Y), New Size(CInt(size.X * 1280 * scale), CInt(size.Y * 720 * scale)), rotation, tint)
        End Sub

        ''' <summary>
        ''' A modal box: title, text and the button labels, drawn every frame until Enter (True)
        ''' or, for a question, Backspace/Escape (False) is pressed, or timeout ms (0: none) pass,
        ''' which answers False to a question and True otherwise. The answer is boxed.
        ''' </summary>
        Public Shared Function ShowMessageBox(text As String, title As String, isQuestion As Boolean, yesLabel As String, centre As Boolean, scale As Double, font As Integer, maxLineLength As Integer, noLabel As String, timeout As Integer) As Object
            Dim opened As DateTime = Now
            Do
                DrawRect(0.5, 0.5, 0.5, 0.3, Color.FromArgb(200, 0, 0, 0))
                DrawWrappedText(title, 0.5, 0.37, Color.White, centre, True, scale * 1.3, CShort(font), True, CShort(maxLineLength))
                DrawWrappedText(text, 0.5, 0.42, Color.White, centre, True, scale, CShort(font), True, CShort(maxLineLength))
                If isQuestion Then
                    DrawWrappedText(yesLabel, 0.4, 0.6, Color.White, centre, True, scale, CShort(font), True, CShort(maxLineLength))
                    DrawWrappedText(noLabel, 0.6, 0.6, Color.White, centre, True, scale, CShort(font), True, CShort(maxLineLength))
                Else
                    DrawWrappedText(yesLabel, 0.5, 0.6, Color.White, centre, True, scale, CShort(font), True, CShort(maxLineLength))
                End If
                GTA.Script.Wait(0)
                Dim answer As Object = Nothing
                If GTA.Game.IsKeyPressed(Keys.Enter) Then
                    answer = True
                ElseIf isQuestion AndAlso (GTA.Game.IsKeyPressed(Keys.Back) OrElse GTA.Game.IsKeyPressed(Keys.Escape)) Then
                    answer = False
                ElseIf timeout > 0 AndAlso Now.Subtract(opened).TotalMilliseconds > timeout Then
                    answer = Not isQuestion
                End If
                If answer IsNot Nothing Then
                    ' The key that answered is let go first, so it reaches neither the game nor a menu.
                    Do While GTA.Game.IsKeyPressed(Keys.Enter) OrElse GTA.Game.IsKeyPressed(Keys.Back) OrElse GTA.Game.IsKeyPressed(Keys.Escape)
                        GTA.Script.Wait(0)
                    Loop
                    Return answer
                End If
            Loop
        End Function

        Partial Public Class MenuItem
            Public Overrides Function ToString() As String
                Return GetValueText()
            End Function
        End Class

    End Class
End Namespace
