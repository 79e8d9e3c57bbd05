' Holds the shared colours and filter text for a menu, plus one instance's navigation state over a
' list of MenuPage objects in Lines, with CurrentLine being the page in use. The shared
' constructor fills the shared fields once. The prompt methods stamp LastUpdated before reading
' input, and IsRecentlyUpdated measures time against that stamp. HandleKeyDown moves CurrentLine
' between pages, sets the page's SelectedIndex and rebuilds the page-position text in _message.
' UpdateSelection, when IsLocked is set, compares CurrentLine and its SelectedIndex with saved
' snapshots and marks IsDirty on any difference.
Imports System.Drawing

Namespace Menu
    Partial Public Class ScriptHost

        Public Shared ErrorColor As Color
        Public Shared BackgroundColor As Color
        Public Shared ForeColor As Color
        Public Shared FilterText As Object
        Public Shared DefaultText As Object
        ''' <summary>
        ''' Cached result of MatchesFilter. It is only meaningful after _isFilterActive has been
        ''' cleared.
        ''' </summary>
        Private Shared _isFilterMatched As Boolean
        ''' <summary>
        ''' Acts as a "not yet computed" flag. It starts True, and MatchesFilter clears it on its
        ''' first call.
        ''' </summary>
        Private Shared _isFilterActive As Boolean
        Public IsSelected As Boolean
        Public IsLocked As Boolean
        Public LastChangedAt As DateTime
        Public IsDirty As Boolean
        Private _filterValue As Object
        Public IsExpanded As Boolean
        Public Shared ShadeColor As Color
        Public Shared HighlightColor As Color
        Public Shared DarkShadeColor As Color
        Public Width As Double
        Public Height As Double
        Public Source As Object
        Private _isRefreshing As Boolean
        ''' <summary>
        ''' Written by each Prompt method before it reads input, and read by IsRecentlyUpdated.
        ''' </summary>
        Public LastUpdated As DateTime
        Public IsVisible As Boolean
        Public IsEnabled As Boolean
        Private _caption As Object
        Private _lastSavedAt As DateTime
        Public IsReadOnly As Boolean
        Private _isLoaded As Boolean
        Public Payload As Object
        Private _message As Object
        Public HasItems As Boolean
        Public IsMultiSelect As Boolean
        Private _pendingCount As Integer
        Public IsModified As Boolean
        Public CreatedAt As DateTime
        Public Version As Integer
        ''' <summary>
        ''' The ordered pages. HandleKeyDown finds CurrentLine here with IndexOf and steps to
        ''' neighbouring entries.
        ''' </summary>
        Public Lines As List(Of MenuPage)
        Public MinWidth As Double
        Public MinHeight As Double
        Private _isCollapsed As Boolean
        Private _fadeAmount As Double
        Private _lastRefreshedAt As DateTime
        Public Shared AccentColor As Color
        Public Shared SelectionColor As Color
        Public Shared BorderColor As Color
        ''' <summary>
        ''' Snapshot of the page seen by the last UpdateSelection run, compared by reference.
        ''' </summary>
        Private _currentSection As Object
        ''' <summary>
        ''' Snapshot of the selected index seen by the last UpdateSelection run.
        ''' </summary>
        Private _currentIndex As Integer
        Private _pendingPair As Object
        Private _anchor As Object
        Private _hiddenSections As List(Of MenuPage)
        ''' <summary>
        ''' Typed Object, but every use casts it with DirectCast to MenuPage, so any other non-null
        ''' value throws InvalidCastException.
        ''' </summary>
        Public CurrentLine As Object
        Public LastLine As Object
        Public Labels As List(Of MenuItem)
        Private _cachedValue As Object
        Private _isDirtyCache As Boolean
        Public IsPinned As Boolean
        Public MaxWidth As Double
        Public MaxHeight As Double
        Public IsWrapping As Boolean
        Public Labels2 As List(Of String)
        Private Shared _syncRoot As Object

        ''' <summary>
        ''' Runs once, before any shared member is first used. FilterText and DefaultText start
        ''' empty, and _isFilterActive starts True so that the first MatchesFilter call computes its
        ''' result.
        ''' </summary>
        Shared Sub New()
            Diagnostics2.iad(Diagnostics2.hzj)
            Diagnostics2.iad(Diagnostics2.hzk)
            ErrorColor = ColorBuilder.ijt(200, 0, 0, 0, ColorBuilder.ijs)
            BackgroundColor = ColorBuilder.ijt(200, 255, 255, 255, ColorBuilder.ijs)
            ForeColor = ColorFactory.iet(ColorFactory.ieq)
            FilterText = ""
            DefaultText = ""
            _isFilterMatched = False
            _isFilterActive = True
            ShadeColor = ColorBuilder.ijt(200, 0, 0, 0, ColorBuilder.ijs)
            HighlightColor = ColorBuilder.ijt(200, 25, 200, 255, ColorBuilder.ijs)
            DarkShadeColor = ColorBuilder.ijt(200, 0, 0, 0, ColorBuilder.ijs)
            AccentColor = ColorBuilder.ijt(255, 154, 232, 255, ColorBuilder.ijs)
            SelectionColor = ColorFactory.iet(ColorFactory.ien)
            BorderColor = ColorFactory.iet(ColorFactory.ieq)
        End Sub

        Public Property filter() As String
            Get
                Return DirectCast(_filterValue, String)
            End Get
            Set(value As String)
                _filterValue = value
            End Set
        End Property

        ''' <summary>
        ''' Evaluates PathChecks.iqg on FilterText only on the first call and returns the cached
        ''' answer afterwards, so later changes to FilterText do not change the result.
        ''' </summary>
        Private Shared Function MatchesFilter() As Boolean
            If _isFilterActive Then
                _isFilterActive = False
                _isFilterMatched = PathChecks.iqg(DirectCast(FilterText, String), PathChecks.ipx)
            End If
            Return _isFilterMatched
        End Function

        ''' <summary>
        ''' Takes the span from LastUpdated to the current Clock.iat time and converts it with
        ''' TimeSpanMath.iay. The test is strictly below 200.0, so a converted value of exactly 200
        ''' gives False.
        ''' </summary>
        Public Function IsRecentlyUpdated() As Boolean
            Dim currentTime As DateTime = Clock.iat(Clock.ias)
            Dim elapsed As TimeSpan = TimeMath.iav(currentTime, LastUpdated, TimeMath.iau)
            Return TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200.0
        End Function

        Public Function HasMatchingOption() As Boolean
            ' Returns True at the first item whose caption compares equal (ibh gives 0) to the
            ' fixed looked-up string. A page with no items gives False.
            For Each item As MenuItem In DirectCast(CurrentLine, MenuPage).Items
                If NativeInput.ibh(DirectCast(item.Caption, String), HashLookup.iaj(48516, HashLookup.iag), False, NativeInput.ibg) = 0 Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' LastUpdated is stamped before input is read. If the text from xj.kka does not parse as
        ''' an Integer, defaultValue is returned; for example, input "abc" with defaultValue 3 gives
        ''' 3.
        ''' </summary>
        Public Function PromptChoice(defaultValue As Integer, Optional message As String = "", Optional defaultText As String = "", Optional maxLength As Integer = 10) As Integer
            LastUpdated = Clock.iat(Clock.ias)
            ' A nonzero comparison against "" means message is non-empty, so an empty message
            ' shows nothing.
            If NativeInput.ibh(message, "", False, NativeInput.ibg) <> 0 Then
                HelpMessenger.inv(message, HelpMessenger.ino)
            End If
            Dim input As String = xj.kka(defaultText, maxLength, xj.kjz)
            Dim result As Integer
            If IntParser2.jqg(input, result, IntParser2.jqf) Then
                Return result
            End If
            Return defaultValue
        End Function

        ''' <summary>
        ''' After a successful Double parse, a second parse runs on a copy of the input rewritten by
        ''' FileFilters.iqk with two looked-up strings. The smaller value wins when both parse; for
        ''' example, 12.5 from the first parse and 1.25 from the second returns 1.25.
        ''' </summary>
        Public Function PromptValue(defaultValue As Double, Optional message As String = "", Optional defaultText As String = "", Optional maxLength As Integer = 10) As Double
            LastUpdated = Clock.iat(Clock.ias)
            If NativeInput.ibh(message, "", False, NativeInput.ibg) <> 0 Then
                HelpMessenger.inv(message, HelpMessenger.ino)
            End If
            Dim input As String = xj.kka(defaultText, maxLength, xj.kjz)
            Dim value As Double
            If we.kew(input, value, we.kev) Then
                Dim alternate As Double = value
                If we.kew(FileFilters.iqk(input, HashLookup.iaj(20538, HashLookup.iag), HashLookup.iaj(47496, HashLookup.iag), FileFilters.iqj), alternate, we.kev) AndAlso alternate < value Then
                    Return alternate
                End If
                Return value
            End If
            Return defaultValue
        End Function

        ''' <summary>
        ''' Unlike the numeric prompts, a non-empty message goes to Delayer.jrs with 5000, and empty
        ''' input, rather than unparsable input, falls back to defaultValue.
        ''' </summary>
        Public Function PromptText(defaultValue As String, Optional message As String = "", Optional defaultText As String = "", Optional maxLength As Integer = 100) As String
            LastUpdated = Clock.iat(Clock.ias)
            If NativeInput.ibh(message, "", False, NativeInput.ibg) <> 0 Then
                Delayer.jrs(message, 5000, Delayer.jrr)
            End If
            Dim input As String = xj.kka(defaultText, maxLength, xj.kjz)
            If NativeInput.ibh(input, "", False, NativeInput.ibg) <> 0 Then
                Return input
            End If
            Return defaultValue
        End Function

        ''' <summary>
        ''' Has no effect unless IsLocked is set. It sets IsDirty and LastChangedAt on a change but
        ''' never clears IsDirty.
        ''' </summary>
        Private Sub UpdateSelection()
            If Not IsLocked Then
                Return
            End If
            ' IsNot compares references, so swapping in a different MenuPage object counts as a
            ' change even if its content is identical.
            If _currentSection IsNot CurrentLine Then
                _currentSection = CurrentLine
                IsDirty = True
                LastChangedAt = Clock.iat(Clock.ias)
            End If
            If _currentIndex <> DirectCast(CurrentLine, MenuPage).SelectedIndex Then
                _currentIndex = DirectCast(CurrentLine, MenuPage).SelectedIndex
                IsDirty = True
                LastChangedAt = Clock.iat(Clock.ias)
            End If
        End Sub

        Private Sub HandleKeyDown(key As System.Windows.Forms.Keys)
            ' The message built here uses pageIndex + 1, so it is one-based; on the second of
            ' three pages it is built from 2 and the page count.
            Dim pageIndex As Integer = Lines.IndexOf(DirectCast(CurrentLine, MenuPage))
            If Lines.Count > 1 Then
                _message = ArrayJoiner.jry(New String() {HashLookup.iaj(48678, HashLookup.iag), HashLookup.iaj(pageIndex + 1, HashLookup.iah), HashLookup.iaj(48696, HashLookup.iag), HashLookup.iaj(gmz(Lines), HashLookup.iah), HashLookup.iaj(21822, HashLookup.iag)}, ArrayJoiner.jrx)
            Else
                _message = ""
            End If

            ' NumPad4 counts as left only while HasItems is True; the Left key always does.
            Dim isLeft As Boolean = key = System.Windows.Forms.Keys.Left OrElse (HasItems AndAlso key = System.Windows.Forms.Keys.NumPad4)

            ' With a single page, the only action is to repair a negative SelectedIndex. The
            ' method then returns and keeps the message set above.
            If gmz(Lines) = 1 Then
                If DirectCast(CurrentLine, MenuPage).SelectedIndex < 0 Then
                    If IsWrapping Then
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = gna(DirectCast(CurrentLine, MenuPage).Items) - 1
                    Else
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = 0
                    End If
                End If
                Return
            End If

            ' Moves to the previous page and selects its last item. From the first page with
            ' IsWrapping set, for example with 3 pages, pageIndex becomes 2 and the last page's
            ' last item is selected. Without wrapping it stays on the first page at item 0.
            If isLeft Then
                pageIndex -= 1
                If pageIndex < 0 Then
                    If IsWrapping Then
                        pageIndex = Lines.Count - 1
                        CurrentLine = Lines(pageIndex)
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = gna(DirectCast(CurrentLine, MenuPage).Items) - 1
                    Else
                        pageIndex = 0
                        DirectCast(CurrentLine, MenuPage).SelectedIndex = 0
                    End If
                Else
                    CurrentLine = Lines(pageIndex)
                    DirectCast(CurrentLine, MenuPage).SelectedIndex = gna(DirectCast(CurrentLine, MenuPage).Items) - 1
                End If
            Else
                ' Any key other than left stays on the current page, selecting its last item when
                ' wrapping and its first item otherwise.
                If IsWrapping Then
                    DirectCast(CurrentLine, MenuPage).SelectedIndex = gna(DirectCast(CurrentLine, MenuPage).Items) - 1
                Else
                    DirectCast(CurrentLine, MenuPage).SelectedIndex = 0
                End If
            End If

            ' Rebuilt after moving so that the text reflects the new pageIndex rather than the
            ' value captured on entry.
            If gmz(Lines) > 1 Then
                _message = ArrayJoiner.jry(New String() {HashLookup.iaj(48678, HashLookup.iag), HashLookup.iaj(pageIndex + 1, HashLookup.iah), HashLookup.iaj(48696, HashLookup.iag), HashLookup.iaj(gmz(Lines), HashLookup.iah), HashLookup.iaj(21822, HashLookup.iag)}, ArrayJoiner.jrx)
            Else
                _message = ""
            End If
        End Sub

    End Class
End Namespace
