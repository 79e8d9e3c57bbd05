Imports System.Drawing
Imports System.Windows.Forms
Imports GTA.Math

Namespace Menu
    Partial Public Class ScriptHost
        Inherits GTA.Script

        ''' <summary>
        ''' Each call performs one frame of the menu. It saves the selection after a short delay and
        ''' restores it once. Then it builds the row layout from the current page, draws the rows,
        ''' the description, the extra labels, the highlighted row and the title, and blocks game
        ''' controls while visible. When IsMultiSelect is false, it undoes the control and player
        ''' changes it made.
        ''' </summary>
        Public Sub DrawDescriptions()
            ' _lastRefreshedAt is only updated while the menu is active, so cellphone controls
            ' stay disabled for half a second after the menu was last active, even on frames where
            ' it is no longer active.
            If Now.Subtract(_lastRefreshedAt).TotalMilliseconds < 500 Then
                DisableCellphoneControls()
            End If
            ' Any exception in the frame, such as CurrentLine being Nothing, is swallowed by the
            ' outer Catch. The rest of that frame's drawing is skipped, and the next call tries
            ' again.
            Try
                ' The selection save is debounced: it runs only once IsDirty is set and 200 ms
                ' have passed since LastChangedAt. IsDirty is cleared before the writes, so a
                ' write that throws is not retried until the next change.
                If IsDirty AndAlso Now.Subtract(LastChangedAt).TotalMilliseconds > 200 Then
                    IsDirty = False
                    Try
                        EnsurePendingPair()
                        ' Two keys are written. The Source key holds the page's position in Lines.
                        ' A second key, built from Source plus that page position, holds the item
                        ' index, so each page keeps its own selection. If _currentSection is not
                        ' in Lines, IndexOf yields -1 and that value is written.
                        WriteIniValue(_pendingPair, "", "" & Source, CStr(Lines.IndexOf(_currentSection)))
                        WriteIniValue(_pendingPair, "", "" & Source & CStr(Lines.IndexOf(_currentSection)), CStr(_currentIndex))
                    Catch
                    End Try
                End If

                ' All drawing and input handling happen only while IsMultiSelect is true. The Else
                ' branch restores controls and player state.
                If IsMultiSelect Then
                    IsExpanded = False
                    UpdateSelection()
                    Dim headerOffset As Double = 0
                    ' The same condition later decides whether the FilterText sprite is drawn, and
                    ' headerOffset pushes every row down when it is.
                    If FilterText <> "" AndAlso MatchesFilter() Then
                        headerOffset = 0.038360000000000005
                    End If

                    ' _isCollapsed is a one-shot flag. On the first frame after it is set, each
                    ' page gets an accent-coloured, checked item at its front and at its end, each
                    ' guarded by a FindItemByName lookup. The pages and their indices are then
                    ' rebuilt.
                    If _isCollapsed Then
                        _isCollapsed = False
                        If Lines.Count > 0 Then
                            For Each page As MenuPage In Lines
                                If page.FindItemByName("") Is Nothing Then
                                    Dim firstItem As New MenuItem(Me, "", "", False)
                                    firstItem.BorderColor = AccentColor
                                    firstItem.IsChecked = True
                                    page.Items.Insert(0, firstItem)
                                End If
                                If page.FindItemByName("") Is Nothing Then
                                    Dim lastItem As New MenuItem(Me, "", "", False)
                                    lastItem.BorderColor = AccentColor
                                    lastItem.IsChecked = True
                                    page.Items.Insert(page.Items.Count, lastItem)
                                End If
                            Next
                        End If
                        RebuildPages()
                        UpdatePageIndices()
                    End If

                    If IsLocked Then
                        ' _isDirtyCache makes the restore happen once per time it is set, and only
                        ' while IsLocked holds.
                        If _isDirtyCache Then
                            _isDirtyCache = False
                            Try
                                EnsurePendingPair()
                                ' This reads back the two keys written by the save above, with 0
                                ' as the fallback for both.
                                Dim savedPage As Integer = ReadIniValue(_pendingPair, "", "" & Source, 0, True)
                                Dim savedItem As Integer = ReadIniValue(_pendingPair, "", "" & Source & CStr(savedPage), 0, True)
                                ' An out-of-range savedPage throws here. The Catch then leaves
                                ' CurrentLine and the selection as they were.
                                CurrentLine = Lines(savedPage)
                                ' Both values are clamped to the page's item range. With 5 items
                                ' and savedItem 7, _pendingCount = max(0, min(4, 6)) = 4 and
                                ' SelectedIndex = 4. On an empty page, min gives -1 and max lifts
                                ' both to 0.
                                _pendingCount = Math.Max(0, Math.Min(CurrentLine.Items.Count - 1, savedItem - 1))
                                CurrentLine.SelectedIndex = Math.Max(0, Math.Min(CurrentLine.Items.Count - 1, savedItem))
                            Catch
                            End Try
                        End If
                    End If

                    If IsMenuActive() Then
                        ProcessInput()
                        ' This timestamp feeds the 500 ms grace check at the top of the method.
                        _lastRefreshedAt = Now
                        DisableCellphoneControls()
                        ' The ElseIf chain handles at most one key per frame, in the order down,
                        ' up, right, left, cinematic camera.
                        If IsControlJustPressed(Game.Animation.controls.INPUT_CELLPHONE_DOWN, False) Then
                            HandleKey(Keys.Down)
                        ElseIf IsControlJustPressed(Game.Animation.controls.INPUT_CELLPHONE_UP, False) Then
                            HandleKey(Keys.Up)
                        ElseIf Not IsControlPressed(Game.Animation.controls.INPUT_AIM) AndAlso IsControlJustPressed(Game.Animation.controls.INPUT_CELLPHONE_RIGHT, False) Then
                            HandleKey(Keys.Right)
                        ElseIf Not IsControlPressed(Game.Animation.controls.INPUT_AIM) AndAlso IsControlJustPressed(Game.Animation.controls.INPUT_CELLPHONE_LEFT, False) Then
                            HandleKey(Keys.Left)
                        ElseIf IsControlJustPressed(Game.Animation.controls.INPUT_VEH_CIN_CAM, False) Then
                            HandleKey(Keys.NumPad0)
                        End If
                    Else
                        ' When the menu is not active, the fade amount is reset to 1 before
                        ' AnimateFade runs at the end of the frame.
                        _fadeAmount = 1
                    End If

                    ' The controls are disabled again every frame while visible. _isLoaded records
                    ' that this happened, so the Else branch re-enables them exactly once. If
                    ' IsVisible goes false while IsMultiSelect stays true, they remain disabled
                    ' until IsMultiSelect turns false.
                    If IsVisible Then
                        _isLoaded = True
                        SetControlEnabled(Game.Animation.controls.INPUT_COVER, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_TALK, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_PICKUP, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_RELOAD, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_MELEE_ATTACK_LIGHT, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_ENTER, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_VEH_EXIT, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_PARACHUTE_DEPLOY, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_PARACHUTE_DETACH, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_FRONTEND_PAUSE, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_INTERACTION_MENU, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_VEH_PREV_RADIO, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_VEH_NEXT_RADIO, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_VEH_RADIO_WHEEL, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_CONTEXT, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_AUTO_RIFLE, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_HANDGUN, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_HEAVY, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_MELEE, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_SHOTGUN, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_SMG, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_SNIPER, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_SPECIAL, False)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_UNARMED, False)
                    End If

                    ' The caption is re-shown as a 100-duration subtitle on every frame. It is
                    ' cleared once more than a second has passed since _lastSavedAt.
                    If (IsVisible OrElse IsEnabled) AndAlso _caption <> "" Then
                        ShowSubtitle(_caption, 100)
                        If Now.Subtract(_lastSavedAt).TotalMilliseconds > 1000 Then
                            _caption = ""
                        End If
                    End If

                    ' Player control follows IsReadOnly every frame. IsPinned marks that control
                    ' was touched, so the Else branch hands it back exactly once.
                    SetPlayerControl(Not IsReadOnly)
                    IsPinned = True
                    ' CreatedAt is moved to Now at most once per 100 ms while the page is drawn.
                    If Now.Subtract(CurrentLine.CreatedAt).TotalMilliseconds > 100 Then
                        CurrentLine.CreatedAt = Now
                    End If

                    ' The length of the longest value text on the page sets how wide the rows are
                    ' drawn.
                    Dim maxTextLength As Integer = 0
                    For Each entry As MenuItem In CurrentLine.Items
                        If Len(entry.GetValueText()) > maxTextLength Then
                            maxTextLength = Len(entry.GetValueText())
                        End If
                    Next

                    ' Texts up to 48 characters do not widen the box. With MinWidth and MinHeight
                    ' both 1, a 96-character text gives 2 × 1.1 = 2.2 and a 30-character text
                    ' gives 1 × 1.1 = 1.1.
                    Dim widthScale As Double = Math.Max(1, maxTextLength / 48) * (MinWidth * MinHeight + 0.1)
                    Dim x As Double = 0.015 + MaxWidth
                    ' Rows step down by lineHeight, which scales with MinWidth. Row rectangles use
                    ' the fixed rowHeight, so a larger MinWidth spreads the rows apart without
                    ' making them taller.
                    Dim lineHeight As Double = 0.028 * MinWidth
                    Dim y As Double = 0.025 + MaxHeight
                    Dim boxWidth As Double = Width * widthScale
                    Dim rowHeight As Double = 0.027
                    ' halfWidth and halfHeight move the top-left row origin to the centre point
                    ' passed to DrawRect.
                    Dim halfWidth As Double = boxWidth * 0.5 - 0.003
                    Dim halfHeight As Double = rowHeight * 0.5 - 0.002
                    ' The starting y and x are captured before y advances. The highlighted row and
                    ' the title are drawn later at these positions.
                    Dim selectedY As Double = y
                    Dim titleY As Double = y
                    Dim titleX As Double = x
                    Height = boxWidth
                    ' A titled page reserves 1.5 line heights, scaled by MinWidth again, above the
                    ' first row.
                    If CurrentLine.Title <> "" Then
                        y += lineHeight * 1.5 * MinWidth
                    End If

                    Dim selectedItem As MenuItem = Nothing
                    ' An empty page gives lastIndex -1, so the loop body never runs and
                    ' selectedItem stays Nothing.
                    Dim lastIndex As Short = CShort(CurrentLine.Items.Count - 1)
                    For itemIndex As Short = 0 To lastIndex
                        Dim item As MenuItem = CurrentLine.Items(itemIndex)
                        If (item.Caption = "" OrElse item.Caption = "" OrElse item.Caption = "") AndAlso item.BorderColor = Color.White Then
                            item.BorderColor = AccentColor
                        End If
                        ' The selected row is skipped here and only its y is remembered. Its
                        ' highlight is drawn after the description and labels so it sits on top of
                        ' them.
                        If Not (CurrentLine.SelectedIndex = itemIndex) Then
                            DrawRect(x + halfWidth, y + halfHeight + headerOffset, boxWidth, rowHeight, Color.FromArgb(item.Alpha, item.HighlightColor.R, item.HighlightColor.G, item.HighlightColor.B))
                            ' Each drawn row stores its size in Padding and its text origin in
                            ' Position for later use outside this method.
                            item.Padding.X = CSng(boxWidth)
                            item.Padding.Y = CSng(rowHeight)
                            ' Items with their own IsSelected flag, which is separate from the
                            ' page's SelectedIndex, get smaller text (0.25 instead of 0.3) shifted
                            ' slightly left. Position still records the usual indent.
                            If Not item.IsSelected Then
                                item.Position.X = CSng(x + 0.0025)
                                item.Position.Y = CSng(y + headerOffset)
                                DrawWrappedText(item.ToString(), x + 0.0025, y + headerOffset, item.BorderColor, False, True, 0.3 * MinWidth, 0, True, 80)
                            Else
                                item.Position.X = CSng(x + 0.0025)
                                item.Position.Y = CSng(y + headerOffset)
                                DrawWrappedText(item.ToString(), x - 0.0005, y + headerOffset, item.BorderColor, False, True, 0.25 * MinWidth, 0, True, 80)
                            End If
                        Else
                            selectedItem = item
                            selectedY = y
                        End If
                        y += lineHeight
                    Next

                    ' y now sits just below the last row, so a bottom description stacks directly
                    ' under the list.
                    If selectedItem IsNot Nothing AndAlso selectedItem.DescriptionLines.Count > 0 Then
                        If selectedItem.DescriptionPosition = MenuItem.TDescriptionPosMode.bottom Then
                            Dim descriptionScale As Double = 0.21 * selectedItem.Scale
                            For Each line As String In selectedItem.DescriptionLines
                                DrawRect(x + halfWidth, y + halfHeight + headerOffset, boxWidth, rowHeight * 0.7, Color.FromArgb(150, 0, 0, 0))
                                DrawWrappedText(line, x, y + headerOffset, Color.White, False, True, descriptionScale, 0, True, 80)
                                y += lineHeight
                            Next
                        ElseIf selectedItem.DescriptionPosition = MenuItem.TDescriptionPosMode.side OrElse selectedItem.DescriptionPosition = MenuItem.TDescriptionPosMode.sideAutosize OrElse selectedItem.DescriptionPosition = MenuItem.TDescriptionPosMode.sideAutosizeYFix Then
                            Dim descriptionWidth As Double = boxWidth
                            Dim descriptionScale As Double = 0.21 * selectedItem.Scale
                            ' The autosize modes measure the description lines, so the panel width
                            ' follows the text rather than the list width.
                            If selectedItem.DescriptionPosition = MenuItem.TDescriptionPosMode.sideAutosize OrElse selectedItem.DescriptionPosition = MenuItem.TDescriptionPosMode.sideAutosizeYFix Then
                                descriptionWidth = MeasureLinesWidth(selectedItem.DescriptionLines, descriptionScale)
                            End If
                            ' yFactor sets where the panel background is centred below the
                            ' selected row. With lineHeight 0.028, Scale 1 and 3 lines, the block
                            ' step is 0.0588. A factor of 0.5 centres the panel 0.0294 below the
                            ' row, and 1.6 centres it 0.094 below.
                            Dim yFactor As Double = 0.5
                            If selectedItem.DescriptionPosition = MenuItem.TDescriptionPosMode.sideAutosizeYFix Then
                                yFactor = 1.6
                            End If
                            Dim descriptionY As Double = selectedY
                            Dim sideOffset As Double = selectedItem.ScrollSpeed
                            Dim panelWidth As Double = descriptionWidth + selectedItem.FadeSpeed
                            Dim panelHeight As Double = rowHeight * 0.7 * selectedItem.Scale * selectedItem.DescriptionLines.Count
                            Dim panelY As Double = descriptionY + lineHeight * 0.7 * selectedItem.Scale * selectedItem.DescriptionLines.Count * yFactor + selectedItem.ScrollOffset
                            ' halfWidth × 2 equals boxWidth minus 0.006, so the side panel starts
                            ' at the list's right edge plus ScrollSpeed. Its centre sits half its
                            ' width further on.
                            DrawRect(x + halfWidth * 2 + sideOffset + panelWidth * 0.5, panelY, panelWidth, panelHeight, Color.FromArgb(150, 0, 0, 0))
                            For Each line As String In selectedItem.DescriptionLines
                                DrawWrappedText(line, x + halfWidth * 2 + sideOffset, descriptionY + headerOffset, Color.White, False, True, descriptionScale, 0, True, 80)
                                descriptionY += lineHeight * 0.7 * selectedItem.Scale
                            Next
                        ElseIf selectedItem.DescriptionPosition = MenuItem.TDescriptionPosMode.custom Then
                            ' Custom mode takes the item's Offset as an absolute origin and
                            ' ignores the list's x and headerOffset.
                            Dim descriptionY As Double = selectedItem.Offset.Y
                            Dim descriptionScale As Double = 0.21 * selectedItem.Scale
                            For Each line As String In selectedItem.DescriptionLines
                                DrawRect(selectedItem.Offset.X, descriptionY + halfHeight, boxWidth, rowHeight * 0.7 * selectedItem.Scale, Color.FromArgb(150, 0, 0, 0))
                                DrawWrappedText(line, selectedItem.Offset.X, descriptionY, Color.White, False, True, descriptionScale, 0, True, 80)
                                descriptionY += lineHeight * 0.7 * selectedItem.Scale
                            Next
                        End If
                    End If

                    ' The extra labels continue from the current y, below the list and any bottom
                    ' description.
                    If Labels2.Count > 0 Then
                        For Each label As String In Labels2
                            DrawRect(x + halfWidth, y + halfHeight + headerOffset, boxWidth, rowHeight * 0.7, Color.FromArgb(150, 0, 0, 0))
                            DrawWrappedText(label, x, y + headerOffset, Color.White, False, True, 0.21, 0, True, 80)
                            y += lineHeight
                        Next
                    End If

                    ' The selected row is drawn as nested rectangles that shrink from ShadeColor
                    ' through HighlightColor and DarkShadeColor. A 200-alpha white row goes on
                    ' top, so the outer ones show as a layered border.
                    If selectedItem IsNot Nothing Then
                        y = selectedY
                        DrawRect(x + halfWidth, y + halfHeight + headerOffset, boxWidth + 0.0085, rowHeight + 0.017, ShadeColor)
                        DrawRect(x + halfWidth, y + halfHeight + headerOffset, boxWidth + 0.005, rowHeight + 0.01, HighlightColor)
                        DrawRect(x + halfWidth, y + halfHeight + headerOffset, boxWidth + 0.0025, rowHeight + 0.005, DarkShadeColor)
                        DrawRect(x + halfWidth, y + halfHeight + headerOffset, boxWidth, rowHeight, Color.FromArgb(200, 255, 255, 255))
                        ' The selected text is drawn at x without the 0.0025 indent used for other
                        ' rows. Its bounds are stored on whatever GetSelectedOption returns.
                        DrawWrappedText(GetSelectedOption().ToString(), x, y + headerOffset, GetSelectedOption().TextColor, False, True, 0.3 * MinWidth, 0, True, 80)
                        GetSelectedOption().Position.X = CSng(x)
                        GetSelectedOption().Position.Y = CSng(y + headerOffset)
                        GetSelectedOption().Padding.X = CSng(boxWidth)
                        GetSelectedOption().Padding.Y = CSng(rowHeight)
                    End If

                    If FilterText <> "" AndAlso MatchesFilter() Then
                        DrawSprite(FilterText, New Vector2(-0.004F, 0.0005F), New Vector2(0.303F, 0.137F), 0, Color.White, 100, 0, 0, 1, New Vector2())
                    End If

                    ' The title bar is drawn after the rows. titleScale widens it for titles over
                    ' 38 characters; for example, a 76-character title doubles it. The taller
                    ' ErrorColor rectangle (1.55 rows) shows around the BackgroundColor one (1.15
                    ' rows).
                    If IsSelected Then
                        Dim titleScale As Double = Math.Max(1, Len(CurrentLine.Title) / 38)
                        Dim outerOffset As Double = boxWidth * 1.045 * titleScale * 0.5 - 0.006
                        Dim innerOffset As Double = boxWidth * 1.015 * titleScale * 0.5 - 0.003
                        DrawRect(x + outerOffset, titleY + halfHeight + headerOffset, boxWidth * 1.045 * titleScale, rowHeight * 1.55, ErrorColor)
                        DrawRect(x + innerOffset, titleY + halfHeight + headerOffset, boxWidth * 1.015 * titleScale, rowHeight * 1.15, BackgroundColor)
                        DrawWrappedText(CurrentLine.Title & _message, titleX - halfWidth * 0.02, titleY - halfHeight * 0.3 + headerOffset, ForeColor, False, True, 0.4 * MinWidth, 0, True, 80)
                    End If
                    ' The fade animation runs once per drawn frame, after everything else has been
                    ' drawn.
                    AnimateFade()
                Else
                    ' Outside IsMultiSelect, the fade amount is reset every frame, and the
                    ' controls and player state are restored at most once.
                    _fadeAmount = 1
                    ' IsPinned ensures control is returned on the first such frame only, not
                    ' repeatedly.
                    If IsPinned Then
                        IsPinned = False
                        SetPlayerControl(True)
                    End If
                    ' This re-enables the same controls the visible branch disabled. _isLoaded is
                    ' then cleared so the next frames skip this block.
                    If _isLoaded Then
                        SetControlEnabled(Game.Animation.controls.INPUT_COVER, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_TALK, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_PICKUP, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_RELOAD, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_MELEE_ATTACK_LIGHT, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_ENTER, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_VEH_EXIT, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_PARACHUTE_DEPLOY, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_PARACHUTE_DETACH, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_FRONTEND_PAUSE, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_INTERACTION_MENU, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_VEH_PREV_RADIO, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_VEH_NEXT_RADIO, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_VEH_RADIO_WHEEL, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_CONTEXT, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_AUTO_RIFLE, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_HANDGUN, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_HEAVY, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_MELEE, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_SHOTGUN, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_SMG, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_SNIPER, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_SPECIAL, True)
                        SetControlEnabled(Game.Animation.controls.INPUT_SELECT_WEAPON_UNARMED, True)
                        _isLoaded = False
                    End If
                End If
            Catch
            End Try
        End Sub

    End Class
End Namespace
