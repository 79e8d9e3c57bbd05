' Draws word-wrapped text through game native calls and holds a few menu helpers for one partial
' class. DrawWrappedText splits a string into lines, then issues one native text-draw sequence per
' line, stepping down the screen by a scale-based amount. AnimateFade decreases a shared fade
' field on each call and uses it to set the alpha of a backing box and three labels. BuildLines
' rebuilds the page list from Source, DisableCellphoneControls passes a fixed set of controls to
' one helper, and EnsurePendingPair creates its object on first use.
Imports System.Drawing
Imports GTA.Native

Namespace Menu
    Partial Public Class ScriptHost

        Public Shared Sub DrawWrappedText(text As Object, x As Double, y As Double, Optional textColor As Color = Nothing, Optional centre As Boolean = False, Optional reserved As Boolean = True, Optional scale As Double = 0.3, Optional font As Short = 0, Optional useFirstBreak As Boolean = True, Optional maxLineLength As Short = 80)

            Dim offset As Double
            Dim wrapped As List(Of String)
            Dim current As String
            Dim pendingBreak As Boolean
            Dim content As String
            Dim index As Integer
            Dim ch As String

            ' When the helper call comparing textColor with Nothing succeeds, a colour from
            ' ColorFactory replaces it, so a caller that omits the colour still gets one.
            If pm.jme(textColor, Nothing, pm.jmd) Then
                textColor = ColorFactory.iet(ColorFactory.ien)
            End If

            wrapped = New List(Of String)
            current = ""

            ' useFirstBreak decides which of two break markers replaces every occurrence of the
            ' first looked-up string before wrapping, so that text either breaks at once or only
            ' becomes a candidate break point.
            If useFirstBreak Then
                text = FileFilters.iqk(text, HashLookup.iaj(19608, HashLookup.iag), HashLookup.iaj(16584, HashLookup.iag), FileFilters.iqj)
            Else
                text = FileFilters.iqk(text, HashLookup.iaj(19608, HashLookup.iag), HashLookup.iaj(44914, HashLookup.iag), FileFilters.iqj)
            End If

            pendingBreak = False
            content = DirectCast(text, String)
            index = 0

            Do While index < EntityKeys.jcr(content, EntityKeys.jcc)

                ch = CharFormat.kbi(qe.joe(content, index, qe.jod), CharFormat.kbh)

                ' The forced-break marker itself is never appended to a line; every other
                ' character is.
                If NativeInput.ibh(ch, HashLookup.iaj(44914, HashLookup.iag), False, NativeInput.ibg) <> 0 Then
                    current = BlipFactory.iei(current, ch, BlipFactory.ieh)
                End If

                ' Overflow does not cut a line in the middle. Unless the character is a break
                ' marker, it only sets pendingBreak, and the line keeps growing until the next
                ' marker arrives. With maxLineLength 80, a line at 81 characters in the middle of
                ' a run keeps going until that marker, so lines can be longer than the limit.
                If EntityKeys.jcr(current, EntityKeys.jcc) > maxLineLength OrElse NativeInput.ibh(ch, HashLookup.iaj(44914, HashLookup.iag), False, NativeInput.ibg) = 0 Then

                    If NativeInput.ibh(ch, HashLookup.iaj(44914, HashLookup.iag), False, NativeInput.ibg) = 0 OrElse NativeInput.ibh(ch, HashLookup.iaj(16584, HashLookup.iag), False, NativeInput.ibg) = 0 Then
                        pendingBreak = False
                        wrapped.Add(current)
                        current = ""
                    ElseIf Not pendingBreak Then
                        pendingBreak = True
                    End If

                End If

                ' This flushes a deferred break on the first marker character after an overflow.
                ' The soft marker is appended before the flush, so it ends the line it closes.
                If pendingBreak AndAlso (NativeInput.ibh(ch, HashLookup.iaj(16584, HashLookup.iag), False, NativeInput.ibg) = 0 OrElse NativeInput.ibh(ch, HashLookup.iaj(44914, HashLookup.iag), False, NativeInput.ibg) = 0) Then
                    pendingBreak = False
                    wrapped.Add(current)
                    current = ""
                End If

                index += 1
            Loop

            ' Leftover characters become the last line. When they contain the looked-up sequence,
            ' an extra line is added before them, and the sequence is replaced in the remaining
            ' text.
            If NativeInput.ibh(current, "", False, NativeInput.ibg) <> 0 Then

                If OptionReader.irm(current, HashLookup.iaj(48746, HashLookup.iag), OptionReader.iri) Then
                    wrapped.Add(HashLookup.iaj(44978, HashLookup.iag))
                    current = FileFilters.iqk(current, HashLookup.iaj(48746, HashLookup.iag), HashLookup.iaj(48766, HashLookup.iag), FileFilters.iqj)
                End If

                wrapped.Add(current)
                current = ""

            End If

            offset = 0

            For Each line As String In wrapped
                ' Each line needs the full set of style natives again before its draw, because
                ' every line is a separate draw call.
                NativeInvoker.jhd(Hash.SET_TEXT_FONT, New InputArgument() {py.jns(font, py.jnr)}, NativeInvoker.jhc)
                ' The first scale argument is fixed at 0.0, so only the second value, scale,
                ' varies.
                NativeInvoker.jhd(Hash.SET_TEXT_SCALE, New InputArgument() {NativeArgs2.jhb(0.0, NativeArgs2.jha), NativeArgs2.jhb(scale, NativeArgs2.jha)}, NativeInvoker.jhc)
                NativeInvoker.jhd(Hash.SET_TEXT_COLOUR, New InputArgument() {re.jre(rd.jrc(textColor, rd.jqy), re.jrd), re.jre(rd.jrc(textColor, rd.jqz), re.jrd), re.jre(rd.jrc(textColor, rd.jra), re.jrd), re.jre(rd.jrc(textColor, rd.jrb), re.jrd)}, NativeInvoker.jhc)
                NativeInvoker.jhd(Hash.SET_TEXT_CENTRE, New InputArgument() {AttachFlags.jkx(centre, AttachFlags.jkw)}, NativeInvoker.jhc)
                NativeInvoker.jhd(Hash.SET_TEXT_DROPSHADOW, New InputArgument() {ArgValues.jil(0, ArgValues.jik), ArgValues.jil(0, ArgValues.jik), ArgValues.jil(0, ArgValues.jik), ArgValues.jil(0, ArgValues.jik), ArgValues.jil(0, ArgValues.jik)}, NativeInvoker.jhc)
                NativeInvoker.jhd(Hash.SET_TEXT_EDGE, New InputArgument() {ArgValues.jil(0, ArgValues.jik), ArgValues.jil(0, ArgValues.jik), ArgValues.jil(0, ArgValues.jik), ArgValues.jil(0, ArgValues.jik), ArgValues.jil(0, ArgValues.jik)}, NativeInvoker.jhc)
                NativeInvoker.jhd(Hash._SET_TEXT_ENTRY, New InputArgument() {oz.jkv(HashLookup.iaj(48774, HashLookup.iag), oz.jku)}, NativeInvoker.jhc)
                NativeInvoker.jhd(Hash._ADD_TEXT_COMPONENT_STRING, New InputArgument() {oz.jkv(line, oz.jku)}, NativeInvoker.jhc)
                NativeInvoker.jhd(Hash._DRAW_TEXT, New InputArgument() {NativeArgs2.jhb(x, NativeArgs2.jha), NativeArgs2.jhb(y + offset, NativeArgs2.jha)}, NativeInvoker.jhc)
                ' The line spacing follows the scale: at 0.3 each line sits 0.021 below the one
                ' before, so the third line is drawn at y + 0.042.
                offset += scale * 0.07
            Next

        End Sub

        Public Sub BuildLines()

            ' CurrentLine and LastLine point to the same new page, and that page is added to Lines
            ' only after the helper call on Lines.
            Me.CurrentLine = New MenuPage(DirectCast(Me.Source, String))

            Me.LastLine = Me.CurrentLine

            Me.gnc(Me.Lines)

            Me.Lines.Add(DirectCast(Me.CurrentLine, MenuPage))

            Me.gnd(Me.Labels)

        End Sub

        Private Sub AnimateFade()

            Dim y, x As Double
            Dim labelColor As Color

            y = 0.84
            x = 0.835

            ' Each call removes 0.05, and anything under 0.001 is set to 0, because repeated
            ' subtraction in floating point may not land exactly on zero. A start value of 1
            ' reaches 0 after about 20 calls.
            If Me._fadeAmount > 0 Then
                Me._fadeAmount -= 0.05
                If Me._fadeAmount < 0.001 Then
                    Me._fadeAmount = 0
                End If
            End If

            ' The label alpha rises as the fade falls: at 0.5 the value 127.5 goes through
            ' MathUtil2.igt before CInt, and at 0 it is 255.
            labelColor = ColorBuilder.ijt(CInt(MathUtil2.igt(255 * (1 - Me._fadeAmount / 1), MathUtil2.ign)), 255, 255, 255, ColorBuilder.ijs)

            ' The backing box is black and its alpha scales to at most 150, so it stays partly
            ' see-through when fully faded in.
            su.jus(x + 0.094, y + 0.0435, 0.2, 0.1, ColorBuilder.ijt(CInt(MathUtil2.igt(150 * (1 - Me._fadeAmount / 1), MathUtil2.ign)), 0, 0, 0, ColorBuilder.ijs), su.jur)

            sv.juu(HashLookup.iaj(48790, HashLookup.iag), x, y, labelColor, False, True, 0.3, 0, True, 80, sv.jut)
            ' The labels are stacked 0.04 and then 0.025 apart.
            y += 0.04
            sv.juu(HashLookup.iaj(48812, HashLookup.iag), x, y, labelColor, False, True, 0.3, 0, True, 80, sv.jut)
            y += 0.025
            sv.juu(HashLookup.iaj(48874, HashLookup.iag), x, y, labelColor, False, True, 0.3, 0, True, 80, sv.jut)

        End Sub

        Private Sub DisableCellphoneControls()

            ' Each listed control goes to the same helper with False.
            ol.jia(Game.Animation.controls.INPUT_CELLPHONE_DOWN, False, ol.jhz)
            ol.jia(Game.Animation.controls.INPUT_CELLPHONE_UP, False, ol.jhz)
            ol.jia(Game.Animation.controls.INPUT_CELLPHONE_RIGHT, False, ol.jhz)
            ol.jia(Game.Animation.controls.INPUT_CELLPHONE_LEFT, False, ol.jhz)
            ol.jia(Game.Animation.controls.INPUT_SPRINT, False, ol.jhz)
            ol.jia(Game.Animation.controls.INPUT_VEH_NEXT_RADIO, False, ol.jhz)
            ol.jia(Game.Animation.controls.INPUT_VEH_PREV_RADIO, False, ol.jhz)
            ol.jia(Game.Animation.controls.INPUT_VEH_RADIO_WHEEL, False, ol.jhz)
            ol.jia(Game.Animation.controls.INPUT_CHARACTER_WHEEL, False, ol.jhz)
            ol.jia(Game.Animation.controls.INPUT_VEH_CIN_CAM, False, ol.jhz)

        End Sub

        Private Sub EnsurePendingPair()

            ' The object is created only while the field is Nothing, so later calls keep the same
            ' instance.
            If Me._pendingPair Is Nothing Then

                Me._pendingPair = New IniStorage.IniFile("", "")

            End If

        End Sub

    End Class
End Namespace
