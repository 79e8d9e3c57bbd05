' Moves the selection around a menu whose pages sit in Lines, with CurrentLine as the active page,
' and lays out text and rectangles for drawing. HandleKeyPress moves between pages and keeps
' SelectedIndex in range, wrapping or clamping by IsWrapping, and writes a page counter into
' _message. SaveSelection and RestoreSelection share _pendingCount and the IsMultiSelect flag. A
' save records the index only while IsMultiSelect is True and then clears it, and a restore sets
' it again. WrapText breaks a string into display lines of about 80 characters.
Imports System.Drawing
Imports System.Windows.Forms
Imports GTA.Native

Namespace Menu
    Partial Public Class ScriptHost

        Private Sub HandleKeyPress(key As Keys)
            ' IndexOf gives -1 when CurrentLine is not in Lines, so the counter would then show 0.
            Dim index As Integer = Lines.IndexOf(DirectCast(CurrentLine, MenuPage))
            If Lines.Count > 1 Then
                _message = HashLookup.Lookup(48678, HashLookup.Decoder) & CStr(index + 1) & HashLookup.Lookup(48696, HashLookup.Decoder) & CStr(Lines.Count) & HashLookup.Lookup(21822, HashLookup.Decoder)
            Else
                _message = ""
            End If

            ' NumPad6 counts as "next" only when HasItems is True, while Right always does.
            Dim isNext As Boolean = key = Keys.Right OrElse (HasItems AndAlso key = Keys.NumPad6)

            ' With a single page, only an index past the end is fixed: it goes to 0 when wrapping,
            ' otherwise to the last item.
            If Lines.Count = 1 Then
                If DirectCast(CurrentLine, MenuPage).SelectedIndex > DirectCast(CurrentLine, MenuPage).Items.Count - 1 Then
                    If IsWrapping Then
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = 0
                    Else
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = DirectCast(CurrentLine, MenuPage).Items.Count - 1
                    End If
                End If
            Else
                ' Going forward opens the next page at its first item. With 3 pages on the third
                ' (index 2), index becomes 3, which is more than 2. With wrapping, the first page
                ' opens at item 0. Without it, index goes back to 2 and the last item is selected.
                If isNext Then
                    index += 1
                    If index > Lines.Count - 1 Then
                        If IsWrapping Then
                            index = 0
                            CurrentLine = Lines(index)
                            DirectCast(CurrentLine, MenuPage).SelectedIndex = 0
                        Else
                            index = Lines.Count - 1
                            DirectCast(CurrentLine, MenuPage).SelectedIndex = DirectCast(CurrentLine, MenuPage).Items.Count - 1
                        End If
                    Else
                        CurrentLine = Lines(index)
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = 0
                    End If
                Else
                    ' On any other key the page stays the same and the selection jumps to its
                    ' first item when wrapping, or to its last when not.
                    If IsWrapping Then
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = 0
                    Else
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = DirectCast(CurrentLine, MenuPage).Items.Count - 1
                    End If
                End If

                ' Built again after the move so the counter shows the new page number.
                If Lines.Count > 1 Then
                    _message = HashLookup.Lookup(48678, HashLookup.Decoder) & CStr(index + 1) & HashLookup.Lookup(48696, HashLookup.Decoder) & CStr(Lines.Count) & HashLookup.Lookup(21822, HashLookup.Decoder)
                Else
                    _message = ""
                End If
            End If
        End Sub

        Friend Sub UpdateSelection(forward As Boolean)
            ' The start index ends the loop after one full lap, so a page whose items all have
            ' IsSelected set cannot loop forever.
            Dim start As Short = CShort(DirectCast(CurrentLine, MenuPage).SelectedIndex)
            Try
                ' Skips over items flagged IsSelected, wrapping at both ends. With 4 items,
                ' starting at 3 and going forward with items 3 and 0 flagged, the selection goes
                ' 3, 0, 1 and stops on 1.
                Do While DirectCast(CurrentLine, MenuPage).Items(DirectCast(CurrentLine, MenuPage).SelectedIndex).IsSelected
                    If forward Then
                        DirectCast(CurrentLine, MenuPage).SelectedIndex += 1
                        If DirectCast(CurrentLine, MenuPage).SelectedIndex > DirectCast(CurrentLine, MenuPage).Items.Count - 1 Then
                            DirectCast(CurrentLine, MenuPage).SelectedIndex = 0
                        End If
                    Else
                        DirectCast(CurrentLine, MenuPage).SelectedIndex -= 1
                        If DirectCast(CurrentLine, MenuPage).SelectedIndex < 0 Then
                            DirectCast(CurrentLine, MenuPage).SelectedIndex = DirectCast(CurrentLine, MenuPage).Items.Count - 1
                        End If
                    End If
                    If DirectCast(CurrentLine, MenuPage).SelectedIndex = start Then
                        Exit Do
                    End If
                Loop
            Catch ex As Exception
            End Try
        End Sub

        Public Function GetSelectedOption() As MenuItem
            ' An empty page shows a help message and returns Nothing, so callers must check for
            ' it.
            If DirectCast(CurrentLine, MenuPage).Items.Count = 0 Then
                HelpMessenger.Show(HashLookup.Lookup(48708, HashLookup.Decoder), HelpMessenger.Handler)
                Return Nothing
            End If
            ' An out-of-range index is reset to 0 before the lookup, so the first item is returned
            ' instead of an exception.
            If DirectCast(CurrentLine, MenuPage).SelectedIndex < 0 OrElse DirectCast(CurrentLine, MenuPage).SelectedIndex > DirectCast(CurrentLine, MenuPage).Items.Count - 1 Then
                DirectCast(CurrentLine, MenuPage).SelectedIndex = 0
            End If
            Return DirectCast(CurrentLine, MenuPage).Items(DirectCast(CurrentLine, MenuPage).SelectedIndex)
        End Function

        Public Sub SaveSelection()
            ' Records only while IsMultiSelect is set. Clearing the flag means a second save
            ' before a restore keeps the first value.
            If IsMultiSelect Then
                IsMultiSelect = False
                _pendingCount = DirectCast(CurrentLine, MenuPage).SelectedIndex
            End If
        End Sub

        Public Sub RestoreSelection()
            DirectCast(CurrentLine, MenuPage).SelectedIndex = _pendingCount
            Try
                ' When the saved item has this caption and a following item exists, both the saved
                ' index and the selection move forward by one. Any exception here, such as a saved
                ' index past the end, is ignored.
                If DirectCast(DirectCast(CurrentLine, MenuPage).Items(_pendingCount).Caption, String) = HashLookup.Lookup(1324, HashLookup.Decoder) Then
                    If _pendingCount + 1 < DirectCast(CurrentLine, MenuPage).Items.Count Then
                        _pendingCount += 1
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = _pendingCount
                    End If
                End If
            Catch ex As Exception
            End Try

            Try
                ' With more than one page, an index at either end is replaced by IndexPicker.Pick.
                ' It uses 1 to Count-1 when at the first item and 0 to Count-2 when at the last.
                If Lines.Count > 1 Then
                    If DirectCast(CurrentLine, MenuPage).SelectedIndex = 0 Then
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = IndexPicker.Pick(1, DirectCast(CurrentLine, MenuPage).Items.Count - 1, IndexPicker.AfterFirst)
                    ElseIf DirectCast(CurrentLine, MenuPage).SelectedIndex = DirectCast(CurrentLine, MenuPage).Items.Count - 1 Then
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = IndexPicker.Pick(0, DirectCast(CurrentLine, MenuPage).Items.Count - 2, IndexPicker.BeforeLast)
                    End If
                End If
            Catch ex As Exception
                ' If picking fails, both the saved and the live index go back to 0.
                _pendingCount = 0
                DirectCast(CurrentLine, MenuPage).SelectedIndex = 0
            End Try

            ' After clearing the caption and raising the alert, IsMultiSelect is set again so the
            ' next SaveSelection records.
            _caption = ""
            AlertSystem.Raise(Me, True, AlertSystem.Handler)
            IsMultiSelect = True
        End Sub

        Public Sub SelectOptionFor(target As Object)
            For Each page As MenuPage In Lines
                For Each item As MenuItem In page.Items
                    ' The match is by reference. The loops do not stop early, so the last match
                    ' across all pages wins, and nothing changes if no item matches.
                    If item.Payload Is target Then
                        CurrentLine = page
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = page.Items.IndexOf(item)
                    End If
                Next
            Next
        End Sub

        Public Shared Sub DrawRect(x As Double, y As Double, width As Double, height As Double, rectColor As Color)
            ' A Color equal to the default value is replaced by one from ColorFactory before
            ' drawing.
            If rectColor = Nothing Then
                rectColor = ColorFactory.Create(ColorFactory.Handler)
            End If
            ' The native DRAW_RECT call receives the coordinates unchanged and the colour as
            ' separate R, G, B and A bytes.
            [Function].Call(Hash.DRAW_RECT, x, y, width, height, rectColor.R, rectColor.G, rectColor.B, rectColor.A)
        End Sub

        Public Shared Function WrapText(value As Object, Optional useBreaks As Boolean = True) As Object
            Dim result As New List(Of String)
            Dim line As String = ""
            If useBreaks Then
                ' One token is swapped for one of two separators chosen by useBreaks, and the loop
                ' below handles the two separators differently.
                value = DirectCast(value, String).Replace(HashLookup.Lookup(19608, HashLookup.Decoder), HashLookup.Lookup(16584, HashLookup.Decoder))
            Else
                value = DirectCast(value, String).Replace(HashLookup.Lookup(19608, HashLookup.Decoder), HashLookup.Lookup(44914, HashLookup.Decoder))
            End If
            Dim pending As Boolean = False
            Dim text As String = DirectCast(value, String)

            For i As Integer = 0 To text.Length - 1
                Dim ch As String = CStr(text.Chars(i))
                ' This separator is never added to the line. Each time it appears, the current
                ' line is flushed whatever its length.
                If ch <> HashLookup.Lookup(44914, HashLookup.Decoder) Then
                    line = line & ch
                End If
                ' Once a line is longer than 80 characters it is marked pending. It is then
                ' flushed at the next separator, so a long line ends at a separator and not in the
                ' middle of a run of text.
                If line.Length > 80 OrElse ch = HashLookup.Lookup(44914, HashLookup.Decoder) Then
                    If ch = HashLookup.Lookup(44914, HashLookup.Decoder) OrElse ch = HashLookup.Lookup(16584, HashLookup.Decoder) Then
                        pending = False
                        result.Add(line)
                        line = ""
                    ElseIf Not pending Then
                        pending = True
                    End If
                End If
                ' Flushes a pending line when a separator arrives after the length limit was
                ' passed.
                If pending AndAlso (ch = HashLookup.Lookup(16584, HashLookup.Decoder) OrElse ch = HashLookup.Lookup(44914, HashLookup.Decoder)) Then
                    pending = False
                    result.Add(line)
                    line = ""
                End If
            Next

            ' Whatever text is left after the loop becomes the last entry. When OptionReader.Check
            ' accepts it, an extra entry goes in before it and a token inside it is replaced.
            If line <> "" Then
                If OptionReader.Check(line, HashLookup.Lookup(48746, HashLookup.Decoder), OptionReader.Handler) Then
                    result.Add(HashLookup.Lookup(44978, HashLookup.Decoder))
                    line = line.Replace(HashLookup.Lookup(48746, HashLookup.Decoder), HashLookup.Lookup(48766, HashLookup.Decoder))
                End If
                result.Add(line)
                line = ""
            End If

            ' The lines come back as a String array typed as Object, so callers must cast it.
            Return result.ToArray()
        End Function
    End Class
End Namespace
