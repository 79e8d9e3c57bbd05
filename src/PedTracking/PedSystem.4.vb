Namespace PedTracking
    Partial Public Class PedSystem
        Partial Public Class LimbState
            ''' <summary>
            ''' NoInlining keeps this method as its own stack frame; the JIT never merges it into a
            ''' caller.
            ''' </summary>
            <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
            Public Function RunMenu(Optional sever As Boolean = False, Optional reset As Boolean = False, Optional clear As Boolean = False) As Object
                ' Declared as Object so each exit can hand back a boxed True or False. The steps
                ' that assign it (254, 84, 306, 268, 179, 278, 73 and Block101) each name a step
                ' that leads on to the single Return at 275. A route that reaches 275 without
                ' passing one of them, such as 226 going to 78 while the 500 ms window is still
                ' open, returns Nothing.
                Dim result As Object = Nothing
                ' HasWound is read once, at step 25, and this copy is used from then on. The same
                ' value drives the rising-edge test at Block90, is written into _isFrozen at
                ' Block106 and picks the change test at 160, so all three agree within one call
                ' even if the property changes meanwhile.
                Dim woundFlag As Boolean
                ' Game time from step 43, as a Double. It is compared with _elapsed at 233 to spot
                ' a new reading, stored into _elapsed at 34 once a reset runs, and divided by
                ' _layerIndex at 212 and again at 38, so the tick test and the fade test work on
                ' the same reading.
                Dim elapsedValue As Double
                ' One Boolean per test or key read, so a later step can branch on a stored answer
                ' instead of reading the property or key again. For example, xKeyPressed is filled
                ' right after the Select and tested at 255, and notLocked2 is filled at 205 and
                ' tested at 267. Being declared outside both loops, these keep their value across
                ' every jump within the call.
                Dim severRequested As Boolean, clearRequested As Boolean, resetRequested As Boolean, armedNow As Boolean, noLastTime As Boolean, severKeyPressed As Boolean, xKeyPressed As Boolean, confirmAccepted As Boolean, notLocked2 As Boolean, backKeyPressed As Boolean
                ' Stays Nothing until step 108 creates it; step 70 is its only reader, right
                ' after, so each save works on a file object made for that one call.
                Dim iniFile As IniStorage.IniFile = Nothing
                ' hasLastTime is True only on a reset call whose _lastTime is non-zero (Block119
                ' then 21), and 140 re-arms on it. notChanged is built at Block137 for the
                ' early-return test at 54, and lastTimeZero is the unarmed route's _lastTime test,
                ' filled at 104 after Dispatcher.Invoke.
                Dim hasLastTime As Boolean, notChanged As Boolean, lastTimeZero As Boolean
                ' Holds three different measurements in turn: game time in milliseconds at 235,
                ' game time again at 311 for the countdown, and the Clock difference from
                ' _severTime at 126 for the bleeding window. Each consumer reads the value written
                ' just before it, so moving a consumer past another write changes what it
                ' measures.
                Dim span As System.TimeSpan
                ' Each of these carries one decision from the step that computes it to the step
                ' that branches on it: shouldTick from Block141 to 40, needsReset from Block143 to
                ' 232, fadeDue from Block145 to 19, dirty from 286 to 64, locked from 46 to 181,
                ' activeOrNotBleeding from Block147 to 173, and paused from Block114 to 149.
                Dim shouldTick As Boolean, needsReset As Boolean, fadeDue As Boolean, dirty As Boolean, locked As Boolean, activeOrNotBleeding As Boolean, paused As Boolean
                ' Compared with 50 at step 79 and shown as 50 minus itself by the prompt at 97.
                ' With _frameCount at 0, a value of 51 ends the countdown; a negative value, which
                ' arises when _frameCount is larger than the game seconds, makes the prompt show
                ' more than 50.
                Dim secondsLeft As Integer
                ' Apart from severedOrNotBleeding, each of these is written by one step only.
                ' severedOrNotBleeding is written at Block110 and may be replaced at 312, and it
                ' is read at 218 and 222; on a route that reaches 218 straight from 181 it still
                ' holds its starting False unless an earlier pass in the same call set it.
                Dim severedOrNotBleeding As Boolean, lockedAgain As Boolean, timeUp As Boolean, severedCheck As Boolean, enabledOrChanged As Boolean, changedCheck As Boolean, severKeyDown As Boolean, xKeyDown As Boolean, confirmResult As Boolean, lockedCheck As Boolean, activeCheck As Boolean, fKeyDown As Boolean, notLocked2Check As Boolean, hasLayer As Boolean
                Dim lineCounter As Short
                ' pendingCheck (119), debugShown (Block97 or Block98) and notDisposedCheck (9)
                ' steer the fixed-position rows of the layer layout, while notAttached (147)
                ' chooses which text goes on the 0.55 row.
                Dim pendingCheck As Boolean, debugShown As Boolean, notDisposedCheck As Boolean, notAttached As Boolean
                ' Only 154, 36 and 170 write it, and 13, 206 and 227 read it to place a row at
                ' 0.55 or 0.6 plus 0.045 per step. lineIndex + 1 is computed as Integer, and
                ' CShort narrows the sum back to this Short.
                Dim lineIndex As Short
                ' pendingFlag (292), disposedFlag (Block88) and notDisposedFlag (236) shape the
                ' stack under the 0.55 row. The key flags hold the bleed, detach and reset reads
                ' made after the footer, and slotFlag, slot8Result and slotFlagCopy track whether
                ' Holder04 slot 08 answered True on the detach route.
                Dim pendingFlag As Boolean, disposedFlag As Boolean, debugFlag As Boolean, notDisposedFlag As Boolean, notDisposed As Boolean, bleedKeyDown As Boolean, detachKeyDown As Boolean, slotFlag As Boolean, slot8Result As Boolean, slotFlagCopy As Boolean, resetKeyDown As Boolean
                Dim settingText As String = Nothing
                ' confirmSave is the reset-key prompt's answer, tested at 49. bleeding is the
                ' IsBleeding snapshot taken at Block127 for Case Else, overHalfSecond is the 500
                ' ms test made at 102 and read at 226, and the slot7 flags carry Holder04 slot
                ' 07's answer from 289 to 193.
                Dim confirmSave As Boolean, debugKeyDown As Boolean, slot7Flag As Boolean, slot7Result As Boolean, slot7Copy As Boolean, backKeyDown As Boolean, notLocked As Boolean, bleeding As Boolean, overHalfSecond As Boolean
                ' Clock reading taken at 250 and used once, at 126, as the later end of the
                ' interval since _severTime.
                Dim currentTime As System.DateTime
                ' Set at Block129 from notFrozen, which Block77 or Block128 fills on the route
                ' just before, and read by 65 to decide whether _hasChanged is raised.
                Dim notFrozenCheck As Boolean
                ' Every call starts at step 25, which reads HasWound before the sever request is
                ' applied.
                Dim state As Integer = 25
Restart:
                Do
                    ' Every GoTo Restart re-enters here and resumes at the step held in state, not
                    ' the one in current. A step that sets only current and then jumps to Restart
                    ' is dropped, and the last stored state runs again. A step that must survive
                    ' that jump has to be stored in state; Continue Do keeps current instead.
                    Dim current As Integer = state
                    Do
                        ' These locals have no initializer, so in Visual Basic they keep whatever
                        ' an earlier pass of this loop left in them instead of starting False.
                        ' Each one is written on its own route just before the matching Block
                        ' label reads it.
                        Dim clearValue, severKeyValue, lastTimeValue, notChangedValue, tickValue, resetValue, fadeValue, bleedValue, changeValue, severedValue, layerValue, bleedKeyValue, detachKeyValue, resetKeyValue, debugKeyValue As Boolean
                        ' Gets its value either at Block77 or at Block128, both of which run
                        ' straight into Block129, the only reader, so no earlier pass's value is
                        ' ever read.
                        Dim notFrozen As Boolean
                        ' Step numbers carry no order of their own. Each Case does one action and
                        ' names its successor, in current for Continue Do or in state for GoTo
                        ' Restart. Many GoTo targets are Block labels after End Select, where
                        ' several stacked labels share one tail, so Block57 and Block58, for
                        ' example, run the same code.
                        Select Case current
                            Case 31
                                GoTo Block128
                            Case 257
                                ' Time is up. _frameCount, _isLocked and _isPaused are reset and
                                ' _isFading is raised, in that order, before the severed check at
                                ' Block108. With _frameCount at 0, 169 reduces to whole seconds of
                                ' game time.
                                _frameCount = 0
                                current = 135
                                ' When HasNoInstance returns True the reset goes on to 135. When
                                ' it returns False, GoTo Restart resumes at whatever step state
                                ' last held, not at 135.
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            ' Step 148 sends here when no clear was honoured, so _isDirty is left
                            ' as it is and the reset parameter is read next at Block105.
                            Case 178
                                GoTo Block105
                            ' With no press, 228 ends the route at Block125, so the bleeding
                            ' snapshot there is the last check of this call.
                            Case 288
                                If backKeyDown Then
                                    current = 117
                                    Continue Do
                                End If
                                current = 228
                                Continue Do
                            Case 20
                                Delays.Wait(1000, Delays.Handler)
                                current = 131
                                Continue Do
                            ' needsReset is True for a changed game time, a sever call or a set
                            ' _isBlending. True runs 121, 145 and 34, then the fade test at 38;
                            ' False skips both the reset and the fade and goes through 75 to the
                            ' pause check at Block113. For example, _elapsed 7 with elapsedValue 9
                            ' resets, while both at 9 with no sever and _isBlending False does
                            ' not.
                            Case 232
                                If needsReset Then
                                    current = 121
                                    Continue Do
                                End If
                                current = 75
                                Continue Do
                            ' Reached from 220 when _lastTime is 0 and GetInstance returns
                            ' Nothing; the call then returns False without drawing the unarmed
                            ' menu at 6.
                            Case 254
                                result = False
                                current = 78
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 99
                                ' This X read (Block95) is separate from the one at 1371. An
                                ' accepted confirm waits 1000 before the lock check, while a
                                ' declined one goes to it directly.
                                If Not xKeyDown Then GoTo Block68
                                current = 5
                                If GetInstance() Is Nothing Then Continue Do
                                current = 0
                                Continue Do
                            ' sever is copied here, but the later tests at 175 and 314 read the
                            ' parameter itself. Both see the same value, since no step in the
                            ' method assigns sever.
                            Case 24
                                severRequested = sever
                                current = 183
                                Continue Do
                            ' Fourth row of the unattached layer block, after 172, 301 and 180;
                            ' its text comes from HashLookup alone with no Holder08 part. Step 27
                            ' draws the next row at 0.525.
                            Case 66
                                ScreenText.Draw(HashLookup.GetString(82494, HashLookup.Decoder), 0.5, 0.5, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 27
                                Continue Do
                            ' With the countdown over and the lock already released at 135,
                            ' clearing _isPaused means the next pass through 149 takes the
                            ' unpaused branch instead of counting again.
                            Case 171
                                _isPaused = False
                                current = 242
                                Continue Do
                            ' Second way to tick: a set _isBlending ticks even when elapsedValue
                            ' is not a multiple of _layerIndex. For example, elapsedValue 7 with
                            ' _layerIndex 3 leaves 1, so only _isBlending or the sever branch at
                            ' 175 can still tick.
                            Case 12
                                If _isBlending Then GoTo Block140
                                current = 175
                                Continue Do
                            ' The only Return in the method; every exit passes through here with
                            ' whatever result holds at that moment.
                            Case 275
                                Return result
                            ' resetRequested is copied at Block105, after the clear handling at
                            ' 148, so a single call can both drop _isDirty and run the reset
                            ' dispatch at 298.
                            Case 151
                                If Not resetRequested Then GoTo Block94
                                current = 298
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            ' Case Else sends a non-bleeding state here when HasNoInstance returns
                            ' True; Block101 then returns _isPaused.
                            Case 166
                                GoTo Block101
                            ' Same game time and no sever call: a reset now happens only if
                            ' _isBlending is set, and 121 then clears that flag before continuing.
                            Case 129
                                resetValue = _isBlending
                                GoTo Block143
                            ' Clears animation on the target that BoneLookup finds for the
                            ' player's character. It sits between EntityCleanup at 200 and the
                            ' animation disable at 41.
                            Case 304
                                AnimationPlayer2.Clear(BoneLookup.GetTarget(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.Handler), ModelLookup.Handler), BoneLookup.Handler), AnimationPlayer2.Handler)
                                current = 41
                                Continue Do
                            Case 87
                                Exit Select
                            Case 127
                                ' Reached from 186 on the attached route, and from 140 when
                                ' HasNoInstance returns False there. When GetInstance returns
                                ' Nothing, 48 uses notDisposed to choose the two fixed rows at 198
                                ' or the footer through 4; otherwise the step named is 10.
                                notDisposed = Not _isDisposed
                                current = 10
                                If GetInstance() IsNot Nothing Then Continue Do
                                current = 48
                                Continue Do
                            Case 270
                                GoTo Block96
                            ' 229 is kept in state rather than current, so it survives the Restart
                            ' jump and the _isActive test runs next.
                            Case 128
                                activeCheck = _isActive
                                state = 229
                                GoTo Restart
                            ' pendingCheck is _hasPending as read at 119. With a pending item, 207
                            ' draws its row at the fixed 0.57; either way Block97 or Block98 then
                            ' reads ShowDebug for 132.
                            Case 137
                                If Not pendingCheck Then GoTo Block98
                                current = 207
                                Continue Do
                            Case 29
                                ScriptHelpers.Pause(ScriptHelpers.Handler)
                                current = 211
                                Continue Do
                            ' Holder06 slot 03 runs before the pause set-up that follows at 153,
                            ' 105 and 182. The re-arm route at 296 runs the same slot before
                            ' returning True.
                            Case 69
                                Holder06.Invoke(Me, Holder06.Holder06Slot03)
                                current = 153
                                Continue Do
                            Case 233
                                ' A game-time value different from the one stored on the last
                                ' reset forces a reset, and so does a sever request at 314.
                                ' Otherwise _isBlending alone decides at 129.
                                If _elapsed <> elapsedValue Then GoTo Block142
                                current = 314
                                Continue Do
                            Case 141
                                ' F runs Holder06 slot 04. Either way the route ends at the footer
                                ' row drawn at 0.75.
                                fKeyDown = KeyStates.IsPressed(System.Windows.Forms.Keys.F, KeyStates.Handler)
                                current = 282
                                Continue Do
                            Case 77
                                Delays.Wait(1000, Delays.Handler)
                                current = 196
                                Continue Do
                            ' No Backspace on the armed menu: nothing is saved, and the reset test
                            ' at Block118 comes next.
                            Case 88
                                GoTo Block118
                            ' Reached only from Block119, so only a reset call can find _lastTime
                            ' non-zero here and re-arm at 231.
                            Case 21
                                lastTimeValue = Not (_lastTime = 0.0)
                                GoTo Block135
                            Case 1
                                ' Backspace while unlocked also turns _isEnabled2 off. While
                                ' locked, only the dirty flag changes.
                                _isEnabled2 = False
                                current = 291
                                Continue Do
                            Case 188
                                severKeyValue = KeyStates.IsPressed(_severKey, KeyStates.Handler)
                                GoTo Block133
                            Case 97
                                ' Shows 50 - secondsLeft. secondsLeft starts at 0 on every call,
                                ' so if neither 169 nor 177 has run before this draw, the prompt
                                ' shows 50.
                                ScreenText.Draw(BlipFactory.Combine(HashLookup.GetString(81998, HashLookup.Decoder), HashLookup.GetString(50 - secondsLeft, HashLookup.Formatter), BlipFactory.Handler), 0.5, 0.5, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 30
                                Continue Do
                            Case 45
                                _isArmed = False
                                current = 73
                                Continue Do
                            Case 38
                                ' elapsedValue is a Double, so Mod is floating-point. With
                                ' _layerIndex 0 the remainder is NaN, which is unequal to 0.0 and
                                ' leaves fadeDue False. For example, elapsedValue 12 with
                                ' _layerIndex 4 gives 0 and reads _isFading, while 13 gives 1 and
                                ' skips it.
                                If elapsedValue Mod _layerIndex <> 0.0 Then GoTo Block144
                                current = 294
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 212
                                ' A zero remainder sets shouldTick at once. A NaN remainder from
                                ' _layerIndex 0 fails this test, and ticking then depends on
                                ' _isBlending and the sever flag. For example, elapsedValue 20
                                ' with _layerIndex 5 ticks here.
                                If elapsedValue Mod _layerIndex = 0.0 Then GoTo Block140
                                current = 12
                                Continue Do
                            Case 265
                                If _isLocked2 Then GoTo Block132
                                current = 188
                                Continue Do
                            ' Locked layout of the unarmed menu: the Holder08 slot 03 text takes
                            ' the 0.5 position below the 0.75, 0.15 row drawn at 143. GetInstance
                            ' then picks 60, which clears _hasChanged before the reset-key gate,
                            ' or 167 for the footer.
                            Case 240
                                ScreenText.Draw(Holder08.GetText(Me, Holder08.Holder08Slot03), 0.5, 0.5, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 60
                                If GetInstance() IsNot Nothing Then Continue Do
                                current = 167
                                Continue Do
                            Case 228
                                GoTo Block125
                            Case 155
                                ' DirectCast throws InvalidCastException if HeaderText holds a
                                ' non-String value; Nothing passes through. The same holds for
                                ' Message, Caption, Collider and _boneName below.
                                ScreenText.Draw(DirectCast(HeaderText, String), 0.5, 0.3, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 8
                                If Not HasNoInstance() Then Continue Do
                                current = 234
                                Continue Do
                            ' xKeyPressed was read right after the Select. A press asks for
                            ' confirmation at 11; no press goes through 302 to the 0.75, 0.15 row
                            ' at Block122 without disarming.
                            Case 255
                                If xKeyPressed Then
                                    current = 11
                                    Continue Do
                                End If
                                current = 302
                                Continue Do
                            ' Step 226 comes here while still inside the 500 ms window when
                            ' GetInstance returns Nothing; Block100 then returns _isPaused instead
                            ' of leaving result as it was.
                            Case 192
                                GoTo Block100
                            ' _isEnabled2 is False on this branch, so only a set _hasChanged can
                            ' restart _severTime at 269.
                            Case 39
                                changeValue = _hasChanged
                                GoTo Block149
                            Case 248
                                current = 275
                                Continue Do
                            ' A press goes through 279 to 284, which clears _hasChanged and leads
                            ' on to Holder04 slot 09 and the save prompt.
                            Case 168
                                resetKeyValue = KeyStates.IsPressed(_resetKey, KeyStates.Handler)
                                GoTo Block159
                            Case 113
                                current = 46
                                Continue Do
                            ' A disposed state adds the row at 13 and raises lineIndex at 170
                            ' before ShowDebug is read; otherwise Block82 reads it directly with
                            ' lineIndex unchanged.
                            Case 266
                                If Not disposedFlag Then GoTo Block82
                                current = 13
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            ' With a wound, Block136 forces notChanged to False, so 54 goes on to
                            ' Dispatcher.Invoke; without one, 199 makes the outcome depend on
                            ' _hasChanged alone.
                            Case 160
                                If Not woundFlag Then
                                    current = 199
                                    Continue Do
                                End If
                                current = 101
                                Continue Do
                            ' GetInstance returning Nothing leads to 187, which tests pendingFlag;
                            ' otherwise current becomes 0 and Case Else runs the bleeding check
                            ' instead.
                            Case 292
                                pendingFlag = _hasPending
                                current = 187
                                If GetInstance() Is Nothing Then Continue Do
                                current = 0
                                Continue Do
                            ' The answer goes into confirmResult, kept apart from confirmAccepted
                            ' at 11, so the two confirm routes never read each other's answer.
                            Case 5
                                confirmResult = OptionReader.Confirm(Me, Holder08.GetText(Me, Holder08.Holder08Slot01), OptionReader.Handler)
                                current = 120
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 94
                                GoTo Block57
                            ' notDisposedFlag was read at 236. A disposed state skips straight to
                            ' the footer; otherwise 227 adds the Message row under the stack.
                            Case 3
                                If Not notDisposedFlag Then GoTo Block76
                                current = 227
                                Continue Do
                            Case 195
                                GoTo Block59
                            ' Re-arm route: True is returned once Holder06 slot 03 has run at 296.
                            Case 278
                                result = True
                                current = 163
                                Continue Do
                            ' slot7Flag records the True answer for 193, which reads it through
                            ' the copy made at Block71.
                            Case 308
                                slot7Flag = True
                                current = 72
                                If GetInstance() Is Nothing Then Continue Do
                                current = 47
                                Continue Do
                            Case 110
                                ' Rows from 0.375 to 0.47 appear only while _isAttached2 is False
                                ' and _layerIndex is above 0.
                                If Not _isAttached2 Then
                                    current = 53
                                    Continue Do
                                End If
                                current = 95
                                Continue Do
                            ' backKeyPressed is the second Backspace read, made at Block61 on the
                            ' armed menu. A press saves through 93, 305, 108 and 70; no press goes
                            ' through 88 to the reset test.
                            Case 159
                                If backKeyPressed Then
                                    current = 93
                                    Continue Do
                                End If
                                current = 88
                                Continue Do
                            Case 258
                                Delays.Wait(1000, Delays.Handler)
                                current = 295
                                Continue Do
                            Case 107
                                ' On the armed route the test is reversed. A zero _lastTime
                                ' disarms and returns False (45, 73), while a non-zero one draws
                                ' the menu at 52.
                                If Not noLastTime Then
                                    current = 52
                                    Continue Do
                                End If
                                current = 45
                                Continue Do
                            Case 298
                                ' A reset request calls Dispatcher.Invoke before the armed check
                                ' at Block94.
                                Dispatcher.Invoke(Me, False, Dispatcher.Handler)
                                current = 67
                                Continue Do
                            Case 269
                                ' Restarts the bleeding window measured at 102.
                                _severTime = Clock.GetNow(Clock.Handler)
                                current = 161
                                Continue Do
                            ' Step 181 comes here when unlocked and HasNoInstance returns True.
                            ' This route runs Holder06 slot 03 at 69, then the pause set-up and
                            ' the effect sequence, instead of the severed check at 218.
                            Case 261
                                current = 69
                                Continue Do
                            Case 242
                                ' The _isFading set here is read at 294 once elapsedValue is a
                                ' multiple of _layerIndex. A due fade is then consumed at 114.
                                _isFading = True
                                state = 285
                                GoTo Restart
                            ' Last row of the layer block, at 0.525. GetInstance then picks 98,
                            ' which ends at Block125, or 116, which goes on to the pending and
                            ' debug rows at fixed positions.
                            Case 27
                                ScreenText.Draw(HashLookup.GetString(82592, HashLookup.Decoder), 0.5, 0.525, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 98
                                If GetInstance() IsNot Nothing Then Continue Do
                                current = 116
                                Continue Do
                            Case 299
                                GoTo Block60
                            Case 122
                                GoTo Block62
                            Case 44
                                GoTo Block61
                            ' Saving on Backspace also disarms, so Block94 finds _isArmed False on
                            ' the next call unless something sets it again, as 231 does on a reset
                            ' call.
                            Case 305
                                _isArmed = False
                                current = 108
                                Continue Do
                            ' Comes after the zero wait at 237 and before ScriptHelpers.Pause at
                            ' 29; its only argument is the player's character.
                            Case 297
                                NativeInvoker.Invoke(CType(13330284274827555877UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.Handler), ModelLookup.Handler), NativeArgs.Handler)}, NativeInvoker.Handler)
                                current = 29
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 80
                                current = 275
                                Continue Do
                            Case 244
                                GoTo Block114
                            ' A detach press clears _hasChanged, then 156 clears slotFlag before
                            ' Holder04 slot 08 is asked at 202.
                            Case 35
                                _hasChanged = False
                                current = 156
                                Continue Do
                            Case 118
                                GoTo Block66
                            Case 89
                                GoTo Block69
                            ' Marks the state dirty; on a later call 185 sees _isDirty and then
                            ' honours the clear parameter.
                            Case 117
                                _isDirty = True
                                current = 194
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 101
                                GoTo Block136
                            ' armedNow comes from Block94. Armed calls re-read _lastTime after
                            ' Dispatcher.Invoke at 176; unarmed ones go through 281 to the reset
                            ' test at Block119.
                            Case 307
                                If armedNow Then
                                    current = 176
                                    Continue Do
                                End If
                                current = 281
                                Continue Do
                            Case 111
                                GoTo Block110
                            ' overHalfSecond was computed at 102. Inside the window the call
                            ' returns at 78 with whatever result holds, Nothing unless an earlier
                            ' step on the route assigned it, or at Block100 with _isPaused when
                            ' GetInstance returns Nothing.
                            Case 226
                                If overHalfSecond Then
                                    current = 50
                                    Continue Do
                                End If
                                current = 78
                                If GetInstance() IsNot Nothing Then Continue Do
                                current = 192
                                Continue Do
                            Case 72
                                GoTo Block71
                            ' Game time unchanged since the last reset. A sever call still forces
                            ' one through Block142; otherwise 129 leaves the choice to
                            ' _isBlending.
                            Case 314
                                If sever Then GoTo Block142
                                current = 129
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            ' _isActive is False on this branch, so activeOrNotBleeding reduces to
                            ' Not IsBleeding.
                            Case 225
                                bleedValue = Not IsBleeding
                                GoTo Block147
                            Case 70
                                ' Reached from the Backspace read at Block61 after _hasChanged and
                                ' _isArmed are cleared. No confirmation prompt comes before this
                                ' write.
                                IniWriter.Write(iniFile, Holder08.GetText(Me, Holder08.Holder08Slot18), Holder08.GetText(Me, Holder08.Holder08Slot11), "", IniWriter.Handler)
                                current = 273
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 120
                                If Not confirmResult Then GoTo Block67
                                current = 252
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 42
                                current = 275
                                Continue Do
                            Case 187
                                If Not pendingFlag Then GoTo Block88
                                current = 23
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            ' Dirty state with no fade due: _hasChanged was cleared at 8, and True
                            ' is returned.
                            Case 268
                                result = True
                                current = 42
                                Continue Do
                            Case 295
                                _isArmed = False
                                current = 7
                                Continue Do
                            Case 114
                                ' A due fade is consumed: _isFading is cleared and the call
                                ' returns False at 306.
                                _isFading = False
                                current = 306
                                Continue Do
                            Case 230
                                If _layerIndex <= 0 Then GoTo Block154
                                state = 309
                                GoTo Restart
                            Case 92
                                current = 9
                                Continue Do
                            Case 249
                                If Not enabledOrChanged Then GoTo Block116
                                current = 269
                                Continue Do
                            Case 46
                                locked = _isLocked
                                current = 181
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 130
                                GoTo Block73
                            Case 85
                                GoTo Block130
                            ' Unattached branch: the layer rows need _layerIndex above 0. With 0
                            ' or less, hasLayer is False and 58 sends the route to the single row
                            ' at 210.
                            Case 53
                                layerValue = _layerIndex > 0
                                GoTo Block153
                            Case 143
                                ' New System.Drawing.Color() is Color.Empty, with all four
                                ' channels 0. Every other row here takes its colour from
                                ' ColorFactory instead.
                                ScreenText.Draw(HashLookup.GetString(81482, HashLookup.Decoder), 0.75, 0.15, New System.Drawing.Color(), False, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 81
                                Continue Do
                            Case 217
                                GoTo Block75
                            ' Turns off animation control on the player's character after the
                            ' clear at 304 and before the zero wait at 237.
                            Case 41
                                AnimationControl.SetEnabled(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.Handler), ModelLookup.Handler), False, AnimationControl.Handler)
                                current = 237
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 74
                                GoTo Block77
                            Case 253
                                If Not slot7Result Then GoTo Block72
                                current = 308
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 221
                                ' The detach key is read only while _hasPending is True. Without
                                ' it, Block156 treats the key as up.
                                If _hasPending Then
                                    current = 112
                                    Continue Do
                                End If
                                current = 100
                                Continue Do
                            ' hasLayer picks the layer block starting at 0.375 (172) or the single
                            ' 0.45 row (210, by way of 262). The else branch stores 262 in state
                            ' so it survives the Restart jump.
                            Case 58
                                If hasLayer Then
                                    current = 172
                                    Continue Do
                                End If
                                state = 262
                                GoTo Restart
                            Case 156
                                slotFlag = False
                                current = 130
                                If Not HasNoInstance() Then Continue Do
                                current = 202
                                Continue Do
                            Case 51
                                If notLocked Then
                                    current = 1
                                    Continue Do
                                End If
                                state = 204
                                GoTo Restart
                            Case 262
                                current = 210
                                Continue Do
                            ' Releases the lock once the countdown passes 50 seconds; _isPaused is
                            ' cleared next, at 171.
                            Case 135
                                _isLocked = False
                                current = 171
                                Continue Do
                            ' A held sever key runs Holder04 slot 06 at 271; both outcomes then
                            ' leave the Select, and X is read right after.
                            Case 125
                                If Not severKeyPressed Then Exit Select
                                current = 271
                                Continue Do
                            Case 173
                                ' The effect sequence runs only when _isActive is False and
                                ' IsBleeding is False. Otherwise Block112 goes straight to the
                                ' pause check.
                                If Not activeOrNotBleeding Then GoTo Block112
                                current = 68
                                Continue Do
                            Case 167
                                GoTo Block78
                            Case 100
                                GoTo Block156
                            Case 205
                                notLocked2 = Not _isLocked2
                                current = 267
                                If GetInstance() Is Nothing Then Continue Do
                                current = 197
                                Continue Do
                            Case 239
                                GoTo Block81
                            Case 208
                                GTA.Native.Function.Call(Of Boolean)(CType(3423943577717663365UL, GTA.Native.Hash), New GTA.Native.InputArgument() {StringArgs.Create(HashLookup.GetString(81942, HashLookup.Decoder), StringArgs.Handler), ArgValues.FromInt(0, ArgValues.Handler)})
                                state = 124
                                GoTo Restart
                            ' Plays a sound on the player's character after the zero wait at 82.
                            ' state carries 283 across Restart, so the explosion at 283 follows.
                            Case 2
                                EntitySound.Play(-1, HashLookup.GetString(81976, HashLookup.Decoder), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.Handler), ModelLookup.Handler), HashLookup.GetString(81942, HashLookup.Decoder), EntitySound.Handler)
                                state = 283
                                GoTo Restart
                            Case 176
                                ' _lastTime is read at 263 only after this Dispatcher.Invoke call.
                                Dispatcher.Invoke(Me, False, Dispatcher.Handler)
                                current = 263
                                Continue Do
                            Case 309
                                bleedKeyValue = KeyStates.IsPressed(_bleedKey, KeyStates.Handler)
                                GoTo Block155
                            Case 78
                                current = 275
                                Continue Do
                            Case 146
                                _isArmed = False
                                current = 143
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 96
                                ScreenText.Draw(HashLookup.GetString(81692, HashLookup.Decoder), 0.5, 0.52, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 44
                                Continue Do
                            Case 109
                                current = 275
                                Continue Do
                            ' Reached from 116, where lineCounter was set to 3. _hasPending then
                            ' decides at 137 whether the fixed pending row at 0.57 is drawn.
                            Case 119
                                pendingCheck = _hasPending
                                current = 137
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 102
                                ' The test is strictly greater than 500. A span of exactly 500 ms
                                ' still counts as inside the window, while 550 ms ends the
                                ' bleeding at 50.
                                overHalfSecond = TimeSpanMath.GetTotal(span, TimeSpanMath.Milliseconds) > 500.0
                                current = 72
                                If Not HasNoInstance() Then Continue Do
                                current = 226
                                Continue Do
                            Case 108
                                ' A new IniFile object is created each time this step runs. Its
                                ' path text comes from Holder08 slot 10.
                                iniFile = New IniStorage.IniFile(Holder08.GetText(Me, Holder08.Holder08Slot10), "")
                                current = 70
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            ' Overwrites span with a fresh game-time reading for 169, so the
                            ' countdown does not use whatever value span already held.
                            Case 311
                                span = SpanFactory.FromMilliseconds(GameTimer.GetTime(GameTimer.Handler), SpanFactory.Handler)
                                current = 169
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            ' When HasNoInstance returns True after the header at 155, the sever
                            ' key is read here directly, without the _isActive and _isLocked2
                            ' gates that 138 applies on the armed route. state carries 115 across
                            ' Restart.
                            Case 234
                                severKeyDown = KeyStates.IsPressed(_severKey, KeyStates.Handler)
                                state = 115
                                GoTo Restart
                            ' Unarmed counterpart of 176: Dispatcher.Invoke runs before _lastTime
                            ' is read at 104.
                            Case 123
                                Dispatcher.Invoke(Me, False, Dispatcher.Handler)
                                current = 104
                                Continue Do
                            Case 267
                                ' With _isLocked2 False, two rows are drawn at 0.485 and 0.52.
                                ' With it True, the Holder08 slot 03 text is drawn at 0.5. Both
                                ' routes then read Backspace.
                                If notLocked2 Then
                                    current = 17
                                    Continue Do
                                End If
                                current = 55
                                Continue Do
                            ' A held debug key takes the Holder04 slot 07 route through 16, 213
                            ' and 289 and skips the Backspace read at 134.
                            Case 293
                                If Not debugKeyDown Then
                                    current = 134
                                    Continue Do
                                End If
                                current = 16
                                Continue Do
                            Case 11
                                ' An accepted confirm waits 1000 and disarms at 295 before the row
                                ' at Block120. A declined one reaches the same row directly
                                ' through Block121.
                                confirmAccepted = OptionReader.Confirm(Me, Holder08.GetText(Me, Holder08.Holder08Slot01), OptionReader.Handler)
                                current = 256
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 91
                                If Not slotFlagCopy Then GoTo Block92
                                current = 20
                                Continue Do
                            Case 243
                                ' Attached and unattached states use the same 0.55 position with
                                ' different text. Only the unattached one (106) goes on to the
                                ' stacked rows.
                                If Not notAttached Then
                                    current = 186
                                    Continue Do
                                End If
                                current = 106
                                Continue Do
                            Case 71
                                GoTo Block121
                            Case 236
                                notDisposedFlag = Not _isDisposed
                                current = 3
                                Continue Do
                            Case 157
                                current = 128
                                Continue Do
                            Case 177
                                secondsLeft = 0
                                current = 83
                                Continue Do
                            ' Message row at the fixed 0.625 of the layer layout, drawn when
                            ' ShowDebug was off at 132 and _isDisposed is False.
                            Case 274
                                ScreenText.Draw(BlipFactory.Combine(HashLookup.GetString(83020, HashLookup.Decoder), DirectCast(Message, String), BlipFactory.Handler), 0.5, 0.625, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 238
                                Continue Do
                            Case 286
                                ' With no fade due, a dirty state drops _hasChanged and returns
                                ' True (8, 268). Otherwise _isLocked decides at 181.
                                dirty = _isDirty
                                state = 64
                                GoTo Restart
                            Case 18
                                ' The reset key is read only while _isDisposed is True. Otherwise
                                ' Block158 treats it as up.
                                If Not _isDisposed Then GoTo Block158
                                current = 168
                                Continue Do
                            ' Second layer row. The layer block sits at fixed positions 0.375,
                            ' 0.425, 0.47, 0.5 and 0.525, not at lineIndex offsets.
                            Case 301
                                ScreenText.Draw(MessageFormatter.Concat(HashLookup.GetString(82208, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot02), HashLookup.GetString(82246, HashLookup.Decoder), MessageFormatter.Handler), 0.5, 0.425, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 180
                                Continue Do
                            ' Marks the limb severed; 190 then clears IsBleeding, and the
                            ' wound-edge test at Block89 follows.
                            Case 189
                                IsSevered = True
                                current = 190
                                Continue Do
                            Case 23
                                ' Fixed at 0.595, which equals 0.55 + 1 × 0.045, the slot
                                ' lineIndex 1 would give. Step 36 then moves lineIndex to 2 for
                                ' the next row.
                                ScreenText.Draw(ArrayJoiner.Join(New String() {HashLookup.GetString(93448, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot06), HashLookup.GetString(82798, HashLookup.Decoder), HashLookup.GetString(_forceValue, HashLookup.Formatter), HashLookup.GetString(82884, HashLookup.Decoder)}, ArrayJoiner.Handler), 0.5, 0.595, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 36
                                Continue Do
                            Case 98
                                GoTo Block83
                            Case 165
                                current = 236
                                Continue Do
                            Case 17
                                ScreenText.Draw(MessageFormatter.Concat(HashLookup.GetString(81534, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot02), HashLookup.GetString(81618, HashLookup.Decoder), MessageFormatter.Handler), 0.5, 0.485, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 96
                                Continue Do
                            ' No wound: notChanged is True when _hasChanged is False, which sends
                            ' 54 to return False at once.
                            Case 199
                                notChangedValue = Not _hasChanged
                                GoTo Block137
                            Case 238
                                GoTo Block85
                            Case 79
                                ' The test is strictly greater than 50. At exactly 50 seconds the
                                ' prompt shows 0 for one more whole second before 257 releases the
                                ' lock.
                                timeUp = secondsLeft > 50
                                current = 215
                                Continue Do
                            ' Reset key up: the debug key is checked next, at 264.
                            Case 86
                                current = 264
                                Continue Do
                            ' debugShown is ShowDebug from Block97 or Block98. On picks the debug
                            ' row at 136; off goes through 92 to the Message row test at 9. Both
                            ' rows use 0.625.
                            Case 132
                                If debugShown Then
                                    current = 136
                                    Continue Do
                                End If
                                current = 92
                                Continue Do
                            Case 148
                                If clearRequested Then
                                    current = 201
                                    Continue Do
                                End If
                                current = 178
                                Continue Do
                            Case 252
                                Delays.Wait(1000, Delays.Handler)
                                current = 118
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 216
                                current = 160
                                Continue Do
                            Case 214
                                If slot8Result Then
                                    current = 103
                                    Continue Do
                                End If
                                current = 19
                                If GetInstance() IsNot Nothing Then Continue Do
                                current = 56
                                Continue Do
                            Case 84
                                result = False
                                current = 248
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            ' Shows the notification after the 1000 wait that follows a True slot
                            ' 07 answer. When HasNoInstance returns True, 98 follows and the route
                            ' ends at Block83.
                            Case 196
                                Logger.Show(HashLookup.GetString(93812, HashLookup.Decoder), DirectCast(HeaderText, String), False, HashLookup.GetString(19844, HashLookup.Decoder), True, 0.3, 0, 80, HashLookup.GetString(19852, HashLookup.Decoder), 0, Logger.Handler)
                                current = 98
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 215
                                If Not timeUp Then GoTo Block109
                                current = 257
                                Continue Do
                            Case 158
                                GoTo Block87
                            ' Single row at 0.45, used when there is no layer block: either
                            ' _isAttached2 is set or _layerIndex is 0 or less. Step 147 then tests
                            ' _isAttached2 to choose the text on the 0.55 row.
                            Case 210
                                ScreenText.Draw(ArrayJoiner.Join(New String() {HashLookup.GetString(83062, HashLookup.Decoder), DirectCast(Caption, String), HashLookup.GetString(83102, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot04), HashLookup.GetString(83136, HashLookup.Decoder)}, ArrayJoiner.Handler), 0.5, 0.45, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 147
                                Continue Do
                            Case 47
                                GoTo Block89
                            Case 32
                                GoTo Block91
                            Case 179
                                result = True
                                state = 272
                                GoTo Restart
                            ' state carries 127 across Restart, so the disposed check for the
                            ' fixed rows at 198 and 203 runs next.
                            Case 186
                                ScreenText.Draw(MessageFormatter.Concat(HashLookup.GetString(83254, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot02), HashLookup.GetString(81618, HashLookup.Decoder), MessageFormatter.Handler), 0.5, 0.55, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                state = 127
                                GoTo Restart
                            ' A reset-key press clears _hasChanged, then runs Holder04 slot 09 at
                            ' 59 before the prompt text is fetched at 62.
                            Case 284
                                _hasChanged = False
                                current = 59
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 103
                                slotFlag = True
                                current = 130
                                Continue Do
                            Case 218
                                severedCheck = severedOrNotBleeding
                                current = 61
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 220
                                ' On the unarmed route only a zero _lastTime opens the menu. A
                                ' non-zero one reads game time at 235 and goes on to the tick
                                ' logic.
                                If Not lastTimeZero Then
                                    current = 235
                                    Continue Do
                                End If
                                current = 6
                                If GetInstance() IsNot Nothing Then Continue Do
                                current = 254
                                Continue Do
                            Case 241
                                GoTo Block160
                            Case 202
                                ' slotFlag becomes True only when Holder04 slot 08 returns True
                                ' (103). Only then does 91 wait 1000 and show the notification at
                                ' 131; False skips both.
                                slot8Result = Holder04.Invoke(Me, Holder04.Holder04Slot08)
                                current = 214
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 185
                                If _isDirty Then
                                    current = 164
                                    Continue Do
                                End If
                                current = 85
                                Continue Do
                            Case 67
                                GoTo Block93
                            Case 59
                                Holder04.Invoke(Me, Holder04.Holder04Slot09)
                                current = 62
                                Continue Do
                            Case 138
                                ' The sever key counts only while neither _isActive nor _isLocked2
                                ' is set. Otherwise Block132 reports it as up.
                                If _isActive Then GoTo Block132
                                current = 265
                                Continue Do
                            ' Armed-menu Backspace: _hasChanged is cleared first, then 305 disarms
                            ' and 108 opens the settings file for the write at 70.
                            Case 93
                                _hasChanged = False
                                current = 305
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 64
                                If dirty Then
                                    current = 8
                                    Continue Do
                                End If
                                current = 113
                                Continue Do
                            Case 37
                                GoTo Block95
                            Case 247
                                GoTo Block97
                            ' Locked: 311 reads game time for the countdown. Unlocked:
                            ' HasNoInstance returning False sends the route back to 83, and True
                            ' goes through 111 to the severed check at Block110.
                            Case 259
                                If lockedAgain Then
                                    current = 311
                                    Continue Do
                                End If
                                current = 83
                                If Not HasNoInstance() Then Continue Do
                                current = 111
                                Continue Do
                            Case 256
                                If confirmAccepted Then
                                    current = 258
                                    Continue Do
                                End If
                                current = 71
                                Continue Do
                            ' Armed counterpart of 155: the same header at 0.3 over the backdrop
                            ' from 52, then 138 applies the sever-key gates.
                            Case 26
                                ScreenText.Draw(DirectCast(HeaderText, String), 0.5, 0.3, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 138
                                Continue Do
                            Case 116
                                lineCounter = 3
                                current = 119
                                If HasNoInstance() Then Continue Do
                                current = 66
                                Continue Do
                            Case 65
                                If Not notFrozenCheck Then GoTo Block107
                                current = 224
                                Continue Do
                            Case 251
                                Holder04.Invoke(Me, Holder04.Holder04Slot06)
                                current = 37
                                Continue Do
                            Case 104
                                lastTimeZero = (_lastTime = 0.0)
                                current = 220
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 150
                                Logger.Show(HashLookup.GetString(93676, HashLookup.Decoder), DirectCast(HeaderText, String), False, HashLookup.GetString(19844, HashLookup.Decoder), True, 0.3, 0, 80, HashLookup.GetString(19852, HashLookup.Decoder), 0, Logger.Handler)
                                current = 89
                                Continue Do
                            Case 49
                                ' A declined prompt goes straight to Block125. An accepted one
                                ' only shows the notification at 150; nothing is written to the
                                ' settings file on this route.
                                If Not confirmSave Then GoTo Block70
                                current = 150
                                Continue Do
                            Case 63
                                current = 240
                                Continue Do
                            ' severedOrNotBleeding holds IsSevered, or Not IsBleeding when 312
                            ' replaced it. Step 144 opens the menu only when this is True.
                            Case 222
                                severedValue = severedOrNotBleeding
                                GoTo Block151
                            Case 302
                                GoTo Block122
                            Case 6
                                ' This backdrop and header pair is drawn on the unarmed route when
                                ' _lastTime is 0. The armed route draws the same pair at 52 and
                                ' 26.
                                ScreenRect.Draw(0.5, 0.5, 0.8, 0.8, ColorBuilder.FromArgb(180, 0, 0, 0, ColorBuilder.Handler), ScreenRect.Handler)
                                current = 155
                                Continue Do
                            Case 73
                                result = False
                                current = 57
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            ' Debug-key press: _hasChanged is cleared and the slot 07 route
                            ' begins; state carries 213 across Restart.
                            Case 16
                                _hasChanged = False
                                state = 213
                                GoTo Restart
                            Case 277
                                GoTo Block99
                            Case 246
                                GoTo Block102
                            Case 303
                                GoTo Block125
                            ' A sever call whose elapsedValue is not a multiple of _layerIndex,
                            ' with _isBlending False, ticks only while _isPaused is set.
                            Case 300
                                tickValue = _isPaused
                                GoTo Block139
                            Case 133
                                If Not _isActive Then
                                    current = 225
                                    Continue Do
                                End If
                                current = 209
                                Continue Do
                            Case 197
                                Holder06.Invoke(Me, Holder06.Holder06Slot04)
                                current = 94
                                Continue Do
                            Case 50
                                ' Bleeding ends only after more than 500 ms since _severTime.
                                ' Below that, IsBleeding stays set and the call returns without
                                ' changing it.
                                IsBleeding = False
                                current = 277
                                Continue Do
                            Case 112
                                detachKeyValue = KeyStates.IsPressed(_detachKey, KeyStates.Handler)
                                GoTo Block157
                            Case 290
                                GoTo Block104
                            Case 134
                                ' Backspace is read here only while the debug key is up. 117 marks
                                ' the state dirty, and 1 also clears _isEnabled2 when _isLocked is
                                ' False.
                                backKeyDown = KeyStates.IsPressed(System.Windows.Forms.Keys.Back, KeyStates.Handler)
                                current = 288
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 75
                                GoTo Block113
                            Case 280
                                current = 222
                                Continue Do
                            Case 8
                                _hasChanged = False
                                current = 268
                                Continue Do
                            ' A detach press runs the slot 08 route through 35; no press stores
                            ' 219 in state, which leads to the reset-key gate at 18.
                            Case 152
                                If detachKeyDown Then
                                    current = 35
                                    Continue Do
                                End If
                                state = 219
                                GoTo Restart
                            ' debugFlag is ShowDebug as read at Block81 or Block82. On adds the
                            ' debug row at 206; off, when GetInstance returns Nothing, goes
                            ' through 165 and 236 to the Message row, shown only while _isDisposed
                            ' is False.
                            Case 142
                                If debugFlag Then
                                    current = 206
                                    Continue Do
                                End If
                                current = 165
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 56
                                GoTo Block74
                            Case 231
                                _isArmed = True
                                current = 296
                                Continue Do
                            Case 25
                                woundFlag = HasWound
                                current = 24
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 62
                                settingText = Holder08.GetText(Me, Holder08.Holder08Slot08)
                                current = 260
                                Continue Do
                            Case 170
                                lineIndex = CShort(lineIndex + 1)
                                current = 239
                                Continue Do
                            Case 14
                                GoTo Block106
                            ' Runs Holder06 slot 05 when 60 found GetInstance returning Nothing;
                            ' then the notification at 131 or, when GetInstance returns Nothing
                            ' again, Block125.
                            Case 174
                                Holder06.Invoke(Me, Holder06.Holder06Slot05)
                                current = 131
                                If GetInstance() IsNot Nothing Then Continue Do
                                current = 303
                                Continue Do
                            Case 310
                                If notDisposedCheck Then
                                    current = 274
                                    Continue Do
                                End If
                                current = 184
                                If GetInstance() IsNot Nothing Then Continue Do
                                current = 191
                                Continue Do
                            Case 190
                                IsBleeding = False
                                current = 47
                                Continue Do
                            ' Zero wait between the last native call at 162 and the sound at 2.
                            ' Step 126 also lands here when GetInstance does not return Nothing.
                            Case 82
                                Delays.Wait(0, Delays.Handler)
                                current = 2
                                Continue Do
                            ' Both outcomes reach Block103. severedCheck only decides whether 312
                            ' first swaps in Not IsBleeding, which 222 reads later.
                            Case 61
                                If Not severedCheck Then GoTo Block103
                                current = 312
                                Continue Do
                            Case 175
                                If Not sever Then GoTo Block138
                                current = 300
                                Continue Do
                            Case 271
                                Holder04.Invoke(Me, Holder04.Holder04Slot06)
                                current = 87
                                Continue Do
                            Case 283
                                ' Spawned on the player's character at offset (0.1, -0.1, -0.1)
                                ' with rotation (90, 0, 0). This ends the effect sequence before
                                ' the pause check.
                                ExplosionSpawner.Spawn(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.Handler), ModelLookup.Handler), HashLookup.GetString(54590, HashLookup.Decoder), HashLookup.GetString(20754, HashLookup.Decoder), New GTA.Math.Vector3(0.1F, -0.1F, -0.1F), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, ExplosionSpawner.Handler)
                                current = 28
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 36
                                lineIndex = CShort(lineIndex + 1)
                                current = 158
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 68
                                ' Effect order matters: state set, cleanup and animation clear and
                                ' disable (68 to 41) come before the zero wait at 237 and the
                                ' native call at 297. The animation at 211 starts only after
                                ' ScriptHelpers.Pause.
                                EntityStateSetter.SetState(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.Handler), ModelLookup.Handler), True, True, EntityStateSetter.Handler)
                                state = 200
                                GoTo Restart
                            Case 193
                                If Not slot7Copy Then GoTo Block84
                                current = 77
                                Continue Do
                            Case 76
                                notLocked = Not _isLocked
                                current = 51
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 131
                                Logger.Show(HashLookup.GetString(93540, HashLookup.Decoder), DirectCast(HeaderText, String), False, HashLookup.GetString(19844, HashLookup.Decoder), True, 0.3, 0, 80, HashLookup.GetString(19852, HashLookup.Decoder), 0, Logger.Handler)
                                current = 32
                                Continue Do
                            Case 294
                                fadeValue = _isFading
                                GoTo Block145
                            Case 285
                                GoTo Block108
                            Case 19
                                If Not fadeDue Then
                                    current = 286
                                    Continue Do
                                End If
                                current = 114
                                Continue Do
                            Case 33
                                lineCounter = CShort(lineCounter + 1)
                                current = 247
                                Continue Do
                            Case 154
                                ' lineIndex restarts at 1 before the stacked rows, so each row's
                                ' position depends on how many rows above it were drawn in this
                                ' call.
                                lineIndex = 1
                                current = 292
                                Continue Do
                            ' TimeSpanReader turns the span from 235 into elapsedValue, the Double
                            ' that 212 and 38 divide by _layerIndex and 233 compares with
                            ' _elapsed.
                            Case 43
                                elapsedValue = TimeSpanReader.Read(span, TimeSpanReader.Handler)
                                current = 212
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 10
                                ' The bleed key is read only while _isLocked2 is False and
                                ' _layerIndex is above 0. Otherwise Block154 treats it as up.
                                If _isLocked2 Then GoTo Block154
                                current = 230
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 296
                                Holder06.Invoke(Me, Holder06.Holder06Slot03)
                                current = 278
                                Continue Do
                            ' notLocked2Check came from 81. Unlocked draws the layer block or the
                            ' 0.45 row starting at 110; locked shows the slot 03 text at 240.
                            Case 15
                                If notLocked2Check Then
                                    current = 110
                                    Continue Do
                                End If
                                current = 63
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 276
                                ScreenText.Draw(HashLookup.GetString(82024, HashLookup.Decoder), 0.5, 0.5, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 141
                                If GetInstance() Is Nothing Then Continue Do
                                current = 56
                                Continue Do
                            ' The clear request is consumed: with _isDirty False, later clear
                            ' arguments are ignored at 185 until _isDirty is set again, as 117
                            ' does after Backspace.
                            Case 201
                                _isDirty = False
                                current = 290
                                Continue Do
                            Case 200
                                EntityCleanup.Clear(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.Handler), ModelLookup.Handler), EntityCleanup.Handler)
                                current = 304
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 281
                                GoTo Block119
                            Case 223
                                GoTo Block86
                            Case 139
                                ScreenText.Draw(Holder08.GetText(Me, Holder08.Holder08Slot03), 0.5, 0.5, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 299
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            ' First layer row at 0.375. If HasNoInstance returns False, current
                            ' becomes 211, the animation step, rather than the next row at 301.
                            Case 172
                                ScreenText.Draw(MessageFormatter.Concat(HashLookup.GetString(82110, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot04), HashLookup.GetString(82172, HashLookup.Decoder), MessageFormatter.Handler), 0.5, 0.375, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 211
                                If Not HasNoInstance() Then Continue Do
                                current = 301
                                Continue Do
                            Case 184
                                debugKeyValue = KeyStates.IsPressed(_debugKey, KeyStates.Handler)
                                GoTo Block161
                            Case 282
                                If fKeyDown Then
                                    current = 197
                                    Continue Do
                                End If
                                current = 22
                                Continue Do
                            Case 164
                                ' clear is honoured only while _isDirty is True; otherwise
                                ' Block130 substitutes False. Step 201 then drops _isDirty.
                                clearValue = clear
                                GoTo Block131
                            ' Attached and not disposed: two fixed rows at 0.6 and, through 203,
                            ' 0.625, then the footer by way of Block62.
                            Case 198
                                ScreenText.Draw(HashLookup.GetString(83270, HashLookup.Decoder), 0.5, 0.6, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 203
                                Continue Do
                            Case 260
                                ' settingText must already hold the Holder08 slot 08 text read at
                                ' 62; on any other route it is still Nothing. The prompt joins the
                                ' formatted _boneName, that text and Collider.
                                confirmSave = OptionReader.Confirm(Me, ArrayJoiner.Join(New String() {HashLookup.GetString(83430, HashLookup.Decoder), SettingFormatter.Format(Me, DirectCast(_boneName, String), SettingFormatter.Handler), HashLookup.GetString(83586, HashLookup.Decoder), settingText, HashLookup.GetString(83604, HashLookup.Decoder), DirectCast(Collider, String)}, ArrayJoiner.Handler), OptionReader.Handler)
                                current = 49
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 183
                                ' sever is applied first. IsSevered is set and IsBleeding cleared
                                ' (189, 190) before the wound edge test.
                                If Not severRequested Then GoTo Block90
                                current = 189
                                Continue Do
                            Case 181
                                ' A locked state returns True at once and skips the severed and
                                ' bleeding checks.
                                If locked Then
                                    current = 179
                                    Continue Do
                                End If
                                current = 218
                                If Not HasNoInstance() Then Continue Do
                                current = 261
                                Continue Do
                            Case 95
                                GoTo Block152
                            ' Game time in milliseconds wrapped as a TimeSpan; 43 converts it to
                            ' elapsedValue for the tick test.
                            Case 235
                                span = SpanFactory.FromMilliseconds(GameTimer.GetTime(GameTimer.Handler), SpanFactory.Handler)
                                current = 43
                                Continue Do
                            Case 149
                                ' Paused and locked runs the countdown. Paused but unlocked leaves
                                ' secondsLeft at 0 and goes to the severed check.
                                If Not paused Then GoTo Block127
                                current = 177
                                Continue Do
                            ' Start of the bleeding window check: Clock now, minus _severTime at
                            ' 126, gives the span tested at 102.
                            Case 250
                                currentTime = Clock.GetNow(Clock.Handler)
                                current = 126
                                Continue Do
                            ' No tick skips the reset and fade steps and goes through 244 straight
                            ' to the pause check at Block114.
                            Case 40
                                If shouldTick Then
                                    current = 233
                                    Continue Do
                                End If
                                current = 244
                                Continue Do
                            ' Clears _hasChanged before the reset-key gate. Reached from 240, from
                            ' 180 when HasNoInstance returns False, and from a bleed-key press at
                            ' 287.
                            Case 60
                                _hasChanged = False
                                current = 18
                                If GetInstance() IsNot Nothing Then Continue Do
                                current = 174
                                Continue Do
                            Case 13
                                ' Rows below the pending row step down by 0.045 per lineIndex,
                                ' which starts at 1 (154). If a pending row was drawn at 0.595,
                                ' lineIndex is 2 here and this row lands at 0.64. Without a
                                ' pending row, this row takes 0.595 itself.
                                ScreenText.Draw(MessageFormatter.Concat(HashLookup.GetString(93484, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot19), HashLookup.GetString(83202, HashLookup.Decoder), MessageFormatter.Handler), 0.5, 0.55 + lineIndex * 0.045, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 170
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 124
                                GTA.Native.Function.Call(Of Boolean)(CType(18303473030733143449UL, GTA.Native.Hash), New GTA.Native.InputArgument() {StringArgs.Create(HashLookup.GetString(81942, HashLookup.Decoder), StringArgs.Handler), ArgValues.FromInt(0, ArgValues.Handler)})
                                current = 162
                                Continue Do
                            Case 28
                                GoTo Block111
                            Case 54
                                ' With no wound and no change there is nothing to show, and the
                                ' call returns False at 84. A wound or a change goes on to
                                ' Dispatcher.Invoke and the _lastTime test.
                                If Not notChanged Then
                                    current = 123
                                    Continue Do
                                End If
                                state = 84
                                GoTo Restart
                            Case 161
                                GoTo Block115
                            Case 126
                                ' _severTime is only ever stored from Clock.GetNow (145, 269), so
                                ' it is subtracted from Clock.GetNow here as well, never from
                                ' GameTimer.
                                span = TimeMath.Subtract(currentTime, _severTime, TimeMath.Handler)
                                current = 102
                                If GetInstance() Is Nothing Then Continue Do
                                current = 82
                                Continue Do
                            Case 229
                                ' When _isActive is False the call disarms at 146 and draws the
                                ' status rows. When it is True it shows the text at 276 and reads
                                ' F.
                                If Not activeCheck Then
                                    current = 146
                                    Continue Do
                                End If
                                state = 276
                                GoTo Restart
                            Case 48
                                If notDisposed Then
                                    current = 198
                                    Continue Do
                                End If
                                current = 4
                                Continue Do
                            Case 22
                                GoTo Block58
                            Case 213
                                slot7Flag = False
                                current = 289
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 147
                                notAttached = Not _isAttached2
                                current = 243
                                Continue Do
                            Case 105
                                ' _isPaused and _isEnabled2 are raised right after _frameCount is
                                ' reset at 153. 149 later starts the 50-second countdown while
                                ' _isPaused is True.
                                _isPaused = True
                                current = 182
                                Continue Do
                            Case 169
                                ' Whole seconds of game time minus _frameCount, floored before
                                ' truncation so a negative fraction rounds down (-0.3 becomes -1).
                                ' For example, 31.7 s with _frameCount 0 gives 31, and the prompt
                                ' at 97 then shows 19.
                                secondsLeft = CInt(Fix(MathUtil2.Floor(TimeSpanMath.GetTotal(span, TimeSpanMath.Seconds) - _frameCount, MathUtil2.Handler)))
                                current = 79
                                Continue Do
                            ' lockedCheck is _isLocked as read at Block68. Locked shows the
                            ' countdown prompt at 97; unlocked reads _isActive at 128 to choose
                            ' between the status rows and the F prompt.
                            Case 313
                                If lockedCheck Then
                                    current = 97
                                    Continue Do
                                End If
                                current = 157
                                Continue Do
                            Case 272
                                current = 275
                                Continue Do
                            Case 191
                                GoTo Block86
                            Case 245
                                current = 221
                                Continue Do
                            Case 273
                                GoTo Block117
                            Case 30
                                GoTo Block80
                            ' Reads _isLocked afresh for 259, after 177 has zeroed secondsLeft.
                            Case 83
                                lockedAgain = _isLocked
                                current = 259
                                Continue Do
                            ' changedCheck came from Block151. True draws the menu, starting with
                            ' the backdrop at 6; False ends with the bleeding snapshot at
                            ' Block126.
                            Case 144
                                If Not changedCheck Then GoTo Block126
                                current = 6
                                Continue Do
                            Case 209
                                GoTo Block146
                            Case 224
                                ' Reached only when HasWound is True and _isFrozen was False, so
                                ' _hasChanged marks the rising edge of the wound. Block106 then
                                ' copies HasWound into _isFrozen, so the same wound does not raise
                                ' _hasChanged again on the next call.
                                _hasChanged = True
                                current = 0
                                If GetInstance() IsNot Nothing Then Continue Do
                                current = 14
                                Continue Do
                            Case 207
                                ScreenText.Draw(ArrayJoiner.Join(New String() {HashLookup.GetString(82762, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot06), HashLookup.GetString(82798, HashLookup.Decoder), HashLookup.GetString(_forceValue, HashLookup.Formatter), HashLookup.GetString(82884, HashLookup.Decoder)}, ArrayJoiner.Handler), 0.5, 0.57, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 33
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 52
                                ScreenRect.Draw(0.5, 0.5, 0.8, 0.8, ColorBuilder.FromArgb(180, 0, 0, 0, ColorBuilder.Handler), ScreenRect.Handler)
                                current = 26
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 140
                                If hasLastTime Then
                                    current = 231
                                    Continue Do
                                End If
                                current = 216
                                If HasNoInstance() Then Continue Do
                                current = 127
                                Continue Do
                            ' Detach key up: the reset-key gate at 18 comes next.
                            Case 219
                                current = 18
                                Continue Do
                            Case 145
                                ' _severTime restarts on every reset, so the 500 ms window checked
                                ' at 102 counts from the latest reset or enable.
                                _severTime = Clock.GetNow(Clock.Handler)
                                current = 34
                                Continue Do
                            Case 34
                                ' Storing elapsedValue here is what lets 233 see an unchanged
                                ' value next time and skip the reset.
                                _elapsed = elapsedValue
                                current = 38
                                Continue Do
                            Case 115
                                ' A held sever key runs Holder04 slot 06 before X is read.
                                If severKeyDown Then
                                    current = 251
                                    Continue Do
                                End If
                                current = 270
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            Case 180
                                ScreenText.Draw(MessageFormatter.Concat(HashLookup.GetString(82326, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot05), HashLookup.GetString(82362, HashLookup.Decoder), MessageFormatter.Handler), 0.5, 0.47, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 66
                                If HasNoInstance() Then Continue Do
                                current = 60
                                Continue Do
                            Case 7
                                GoTo Block120
                            Case 81
                                notLocked2Check = Not _isLocked2
                                state = 15
                                GoTo Restart
                            Case 194
                                _hasChanged = False
                                current = 76
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            ' Plays an animation on the player's character, after the pause at 29
                            ' on the effect route; 208 then starts the native calls.
                            Case 211
                                PedAnimator.Play(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.Handler), ModelLookup.Handler), HashLookup.GetString(81876, HashLookup.Decoder), HashLookup.GetString(81906, HashLookup.Decoder), 8.0, Game.Animation.animFlags.normal, False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.Handler)
                                current = 208
                                Continue Do
                            Case 55
                                current = 139
                                Continue Do
                            Case 287
                                If bleedKeyDown Then
                                    current = 60
                                    Continue Do
                                End If
                                current = 245
                                Continue Do
                            Case 237
                                Delays.Wait(0, Delays.Handler)
                                current = 297
                                If GetInstance() Is Nothing Then Continue Do
                                current = 244
                                Continue Do
                            Case 121
                                ' 129 treats a True _isBlending as a reset request, so it is
                                ' cleared before _severTime and _elapsed are refreshed. Left set,
                                ' it would request the same reset on every call.
                                _isBlending = False
                                current = 145
                                Continue Do
                            Case 312
                                ' severedOrNotBleeding first holds IsSevered (Block108 to
                                ' Block110). Once that is True it is overwritten here with Not
                                ' IsBleeding, and 222 reads this second value.
                                severedOrNotBleeding = Not IsBleeding
                                current = 246
                                Continue Do
                            Case 204
                                GoTo Block124
                            Case 153
                                _frameCount = 0
                                current = 105
                                Continue Do
                            Case 4
                                GoTo Block63
                            Case 90
                                GoTo Block76
                            Case 227
                                ' The base is 0.6 rather than 0.55, so this row sits 0.005 lower
                                ' than a stacked row at the same index. For example, lineIndex 3
                                ' gives 0.735.
                                ScreenText.Draw(BlipFactory.Combine(HashLookup.GetString(83020, HashLookup.Decoder), DirectCast(Message, String), BlipFactory.Handler), 0.5, 0.6 + lineIndex * 0.045, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 217
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 263
                                noLastTime = (_lastTime = 0.0)
                                current = 107
                                Continue Do
                            Case 9
                                notDisposedCheck = Not _isDisposed
                                current = 310
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 264
                                ' The debug key is polled only when ShowDebug is on.
                                If ShowDebug Then
                                    current = 184
                                    Continue Do
                                End If
                                current = 241
                                If HasNoInstance() Then Continue Do
                                GoTo Restart
                            ' Debug row at 0.6 plus 0.045 per lineIndex. With a pending row and a
                            ' disposed row drawn, lineIndex is 3 here and the row lands at 0.735;
                            ' with neither it is 1, giving 0.645.
                            Case 206
                                ScreenText.Draw(MessageFormatter.Concat(HashLookup.GetString(82898, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot07), HashLookup.GetString(82952, HashLookup.Decoder), MessageFormatter.Handler), 0.5, 0.6 + lineIndex * 0.045, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 90
                                Continue Do
                            Case 57
                                current = 275
                                Continue Do
                            ' resetKeyDown came from Block159. A press leads to 284 and the save
                            ' prompt; no press goes through 86 to the debug-key check.
                            Case 279
                                If resetKeyDown Then
                                    current = 284
                                    Continue Do
                                End If
                                current = 86
                                Continue Do
                            Case 163
                                current = 275
                                Continue Do
                            Case 162
                                ' The three native calls at 208, 124 and 162 each take, with 0,
                                ' the same string the sound at 2 passes as its last argument.
                                GTA.Native.Function.Call(Of Boolean)(CType(8306253829043839218UL, GTA.Native.Hash), New GTA.Native.InputArgument() {StringArgs.Create(HashLookup.GetString(81942, HashLookup.Decoder), StringArgs.Handler), ArgValues.FromInt(0, ArgValues.Handler)})
                                current = 82
                                Continue Do
                            Case 291
                                GoTo Block123
                            Case 203
                                ScreenText.Draw(HashLookup.GetString(83322, HashLookup.Decoder), 0.5, 0.625, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                state = 122
                                GoTo Restart
                            Case 306
                                result = False
                                current = 80
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            ' Same debug text as 206, but at the fixed 0.625 of the layer layout
                            ' instead of a lineIndex offset.
                            Case 136
                                ScreenText.Draw(MessageFormatter.Concat(HashLookup.GetString(82898, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot07), HashLookup.GetString(82952, HashLookup.Decoder), MessageFormatter.Handler), 0.5, 0.625, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 223
                                Continue Do
                            Case 182
                                _isEnabled2 = True
                                current = 133
                                If GetInstance() Is Nothing Then Continue Do
                                GoTo Restart
                            Case 106
                                ScreenText.Draw(MessageFormatter.Concat(HashLookup.GetString(93410, HashLookup.Decoder), Holder08.GetText(Me, Holder08.Holder08Slot02), HashLookup.GetString(81618, HashLookup.Decoder), MessageFormatter.Handler), 0.5, 0.55, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                                current = 154
                                Continue Do
                            Case 289
                                ' As with slot 08, only a True return sets slot7Flag (308), and
                                ' only then does 193 wait 1000 and show the notification at 196.
                                slot7Result = Holder04.Invoke(Me, Holder04.Holder04Slot07)
                                current = 253
                                Continue Do
                            Case Else
                                ' Step 0 and any unlisted number land here. A bleeding state goes
                                ' to the 500 ms window check at 250. Otherwise the call either
                                ' returns _isPaused or continues to the tick check at 40.
                                If bleeding Then
                                    current = 250
                                    Continue Do
                                End If
                                current = 166
                                If HasNoInstance() Then Continue Do
                                current = 40
                                Continue Do
                        End Select
                        ' Both Exit Select routes (87 and 125) end here, so X is polled right
                        ' after the sever key is handled or skipped.
                        xKeyPressed = KeyStates.IsPressed(System.Windows.Forms.Keys.X, KeyStates.Handler)
                        current = 255
                        Continue Do
' Block57 is reached from 94 after Holder06 slot 04, Block58 from 22 when F is up; both draw the
' footer.
Block57:
Block58:
                        GoTo Block80
' Entered from Block116 when _isEnabled2 is False; only a set _hasChanged can still open the menu,
' through 222.
Block59:
                        If Not _hasChanged Then GoTo Block150
                        current = 222
                        Continue Do
' Block60 comes from 299 after the locked row, Block61 from 44 after the two unlocked rows; both
' read Backspace once.
Block60:
Block61:
                        ' This second Backspace read, after the menu rows, saves settings at 108
                        ' instead of marking the state dirty.
                        backKeyPressed = KeyStates.IsPressed(System.Windows.Forms.Keys.Back, KeyStates.Handler)
                        current = 159
                        Continue Do
' Block62 to Block65 are entry points that all end up at the footer at Block79.
Block62:
Block63:
Block64:
Block65:
                        GoTo Block79
' Entry points of the lock check: 118 after an accepted confirm and its wait, 120 for a declined
' one, and 99 when X is up.
Block66:
Block67:
Block68:
                        lockedCheck = _isLocked
                        current = 313
                        If HasNoInstance() Then Continue Do
                        GoTo Restart
' After the save prompt, either answer ends at Block125.
Block69:
Block70:
                        GoTo Block125
Block71:
Block72:
                        slot7Copy = slot7Flag
                        current = 193
                        Continue Do
' On the detach route slotFlag was set at 156 or 103, so 91 waits and notifies only after a True
' slot 08 answer.
Block73:
Block74:
                        slotFlagCopy = slotFlag
                        current = 91
                        If GetInstance() Is Nothing Then Continue Do
                        GoTo Restart
Block75:
Block76:
                        GoTo Block64
' notFrozen is True when a wound is present and _isFrozen is still False; Block129 passes it on to
' 65.
Block77:
                        notFrozen = Not _isFrozen
                        GoTo Block129
Block78:
Block79:
Block80:
                        ' Footer row at 0.75. Step 10 then goes on to the bleed-key check.
                        ScreenText.Draw(HashLookup.GetString(81692, HashLookup.Decoder), 0.5, 0.75, ColorFactory.GetColor(ColorFactory.Handler), True, True, 0.3, 0, True, 80, ScreenText.Handler)
                        current = 10
                        Continue Do
' Block81 follows the disposed row and Block82 skips it; both read ShowDebug for 142.
Block81:
Block82:
                        debugFlag = ShowDebug
                        current = 142
                        Continue Do
Block83:
Block84:
                        GoTo Block125
Block85:
Block86:
                        GoTo Block65
' Block87 follows the pending row (158), while Block88 comes straight from 187 without one; both
' read _isDisposed for 266.
Block87:
Block88:
                        disposedFlag = _isDisposed
                        current = 266
                        Continue Do
Block89:
Block90:
                        ' Without a wound the edge test is skipped: step 31 leads to Block128,
                        ' which forces notFrozen to False.
                        If woundFlag Then GoTo Block77
                        current = 31
                        Continue Do
Block91:
Block92:
                        GoTo Block125
' Block93 follows Dispatcher.Invoke on a reset call, Block94 comes without it. When HasNoInstance
' returns False, the call ends at 248 instead of reaching 307.
Block93:
Block94:
                        armedNow = _isArmed
                        current = 248
                        If Not HasNoInstance() Then Continue Do
                        current = 307
                        Continue Do
Block95:
Block96:
                        xKeyDown = KeyStates.IsPressed(System.Windows.Forms.Keys.X, KeyStates.Handler)
                        current = 99
                        Continue Do
Block97:
Block98:
                        debugShown = ShowDebug
                        current = 132
                        Continue Do
' Block99 follows 50 ending the bleeding, Block100 comes from 192, and Block101 from 166 for a
' non-bleeding state.
Block99:
Block100:
Block101:
                        ' result mirrors _isPaused on this route.
                        result = _isPaused
                        current = 109
                        If GetInstance() Is Nothing Then Continue Do
                        current = 91
                        Continue Do
Block102:
Block103:
                        ' If _isEnabled2 or _hasChanged is set, _severTime restarts at 269 before
                        ' the menu checks continue.
                        If _isEnabled2 Then GoTo Block148
                        current = 39
                        Continue Do
Block104:
Block105:
                        resetRequested = reset
                        current = 151
                        Continue Do
' Block106 follows 224 raising _hasChanged; Block107 is taken when 65 found no rising edge.
Block106:
Block107:
                        ' _isFrozen follows HasWound in both directions, including when the wound
                        ' clears, so a later wound produces a fresh edge.
                        _isFrozen = woundFlag
                        current = 185
                        Continue Do
' Three entries to the severed check: 285 after the time-up reset, Block109 while the countdown
' still runs, and 111 when the state is unlocked.
Block108:
Block109:
Block110:
                        severedOrNotBleeding = IsSevered
                        current = 218
                        Continue Do
' Entries to the pause check: 28 after the effect sequence, Block112 when 173 skipped it, 75 with
' no reset due, and 244 with no tick.
Block111:
Block112:
Block113:
Block114:
                        paused = _isPaused
                        current = 149
                        Continue Do
' Block115 follows 269 restarting _severTime; Block116 comes without it.
Block115:
Block116:
                        If Not _isEnabled2 Then GoTo Block59
                        current = 280
                        If GetInstance() Is Nothing Then Continue Do
                        GoTo Restart
' The armed menu's Backspace routes end here, after the save (273) or without it (88), as does 281
' for unarmed calls.
Block117:
Block118:
Block119:
                        ' Only a reset call with a non-zero _lastTime re-arms at 231. That route
                        ' then runs Holder06 slot 03 and returns True.
                        If Not reset Then GoTo Block134
                        current = 21
                        If GetInstance() Is Nothing Then Continue Do
                        GoTo Restart
' Block120 follows the disarm at 295, Block121 a declined confirm and Block122 an X left up; only
' the first has disarmed.
Block120:
Block121:
Block122:
                        ScreenText.Draw(HashLookup.GetString(81482, HashLookup.Decoder), 0.75, 0.15, New System.Drawing.Color(), False, True, 0.3, 0, True, 80, ScreenText.Handler)
                        current = 205
                        Continue Do
' Block123 to Block127 all lead to the IsBleeding snapshot, the shared end of most menu routes
' before Case Else.
Block123:
Block124:
Block125:
Block126:
Block127:
                        bleeding = IsBleeding
                        current = 0
                        If HasNoInstance() Then Continue Do
                        current = 0
                        Continue Do
Block128:
                        notFrozen = False
Block129:
                        notFrozenCheck = notFrozen
                        current = 65
                        Continue Do
Block130:
                        clearValue = False
Block131:
                        clearRequested = clearValue
                        current = 148
                        If HasNoInstance() Then Continue Do
                        GoTo Restart
Block132:
                        severKeyValue = False
Block133:
                        severKeyPressed = severKeyValue
                        current = 125
                        If HasNoInstance() Then Continue Do
                        GoTo Restart
' A call without reset can never re-arm here, whatever _lastTime holds.
Block134:
                        lastTimeValue = False
Block135:
                        hasLastTime = lastTimeValue
                        current = 140
                        Continue Do
Block136:
                        notChangedValue = False
Block137:
                        notChanged = notChangedValue
                        current = 54
                        If GetInstance() Is Nothing Then Continue Do
                        current = 24
                        Continue Do
' Not a sever call: the third way to tick is closed.
Block138:
                        tickValue = False
Block139:
                        GoTo Block141
Block140:
                        tickValue = True
Block141:
                        shouldTick = tickValue
                        current = 40
                        Continue Do
' Reset forced by a changed game time or a sever call, regardless of _isBlending.
Block142:
                        resetValue = True
Block143:
                        needsReset = resetValue
                        state = 232
                        GoTo Restart
Block144:
                        fadeValue = False
Block145:
                        fadeDue = fadeValue
                        current = 19
                        If GetInstance() Is Nothing Then Continue Do
                        GoTo Restart
Block146:
                        bleedValue = False
Block147:
                        activeOrNotBleeding = bleedValue
                        current = 173
                        Continue Do
Block148:
                        changeValue = True
Block149:
                        enabledOrChanged = changeValue
                        current = 249
                        If GetInstance() Is Nothing Then Continue Do
                        GoTo Restart
Block150:
                        severedValue = False
Block151:
                        changedCheck = severedValue
                        current = 144
                        If GetInstance() Is Nothing Then Continue Do
                        current = 115
                        Continue Do
' Attached state: no layer block, so 58 moves on to the single 0.45 row.
Block152:
                        layerValue = False
Block153:
                        hasLayer = layerValue
                        current = 58
                        If HasNoInstance() Then Continue Do
                        GoTo Restart
Block154:
                        bleedKeyValue = False
Block155:
                        bleedKeyDown = bleedKeyValue
                        current = 287
                        If GetInstance() Is Nothing Then Continue Do
                        current = 102
                        Continue Do
Block156:
                        detachKeyValue = False
Block157:
                        detachKeyDown = detachKeyValue
                        state = 152
                        GoTo Restart
Block158:
                        resetKeyValue = False
Block159:
                        resetKeyDown = resetKeyValue
                        current = 233
                        If Not HasNoInstance() Then Continue Do
                        current = 279
                        Continue Do
' ShowDebug off: the debug key counts as up without being read.
Block160:
                        debugKeyValue = False
Block161:
                        debugKeyDown = debugKeyValue
                        ' No Continue Do is needed here: reaching Loop re-enters the inner Do with
                        ' current still holding 293.
                        current = 293
                    Loop
                Loop
            End Function
        End Class
    End Class
End Namespace
