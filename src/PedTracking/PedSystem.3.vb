Namespace PedTracking
    Partial Public Class PedSystem
        Partial Public Class LimbState

            ''' <summary>
            ''' The JIT never inlines this method into its callers, so it always runs in its own
            ''' stack frame.
            ''' </summary>
            <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
            Public Function ProcessInput(Optional firstFlag As Boolean = False, Optional secondFlag As Boolean = False, Optional thirdFlag As Boolean = False) As Object
                ' result stays Nothing only until the first assignment, and every assignment
                ' stores True, False or _isPaused. Of the parameters, firstFlag is read only at
                ' states 179 and 65, secondFlag only at Step96 and Step94, and thirdFlag only at
                ' State1. Each is therefore consulted only on the routes that reach those steps.
                Dim result As Object = Nothing
                Dim woundFlag As Boolean
                Dim currentSeconds As Double
                ' Most of these Booleans are written by one step and tested by the step it hands
                ' off to. A branch condition can then be carried across a Continue Do or an
                ' outer-loop pass without re-reading the field. canAct, thirdCopy, severAllowed,
                ' hasLastTime and the other tempN targets are filled through the shared labels at
                ' the end of the Select.
                Dim canAct, thirdCopy, secondCopy, armedNow, noLastTime, severAllowed, xKeyDown, optionEnabled, notLocked2, logResult, backKeyDown, hasLastTime, notChanged, lastTimeZero As Boolean
                Dim clockTime As System.TimeSpan
                Dim pausedCheck, blendCheck, fadingCheck, dirtyFlag, lockedFlag, notActive, pausedFlag As Boolean
                Dim elapsedSeconds As Integer
                Dim lockedFlag2, timeExceeded, changedCheck, severKeyDown, xKeyDown2, optionEnabled2, lockedFlag3, activeFlag, fKeyDown, notLocked3, layerCheck As Boolean
                Dim counterA As Short
                Dim pendingFlag, debugFlag, notDisposed, notAttached As Boolean
                Dim counterB As Short
                Dim debugFlag2, notDisposed2, notDisposed3, bleedCheck, detachCheck, optionEnabled3, debugCheck, animPlayed, slotFlag, animPlayed2, backKeyDown2, notLocked As Boolean
                Dim slotText As String = Nothing
                ' Every call starts at the wound sample. Only fields carry state from one call to
                ' the next.
                Dim nextState As Integer = 102
                ' This is a state machine. Inside the inner loop, Continue Do re-enters the Select
                ' with state. Exit Do returns to the outer loop, which resumes at nextState. A
                ' step that sets state and then exits continues at whatever nextState last held,
                ' not at the state it just set.
                Do
                    ' state lives only for one pass of the inner loop, and Exit Do throws it away.
                    ' A step that writes nextState, such as 81 writing 49, therefore also decides
                    ' where every later Exit Do resumes until another step writes nextState.
                    Dim state As Integer = nextState
                    Do
                        ' Each tempN carries one condition into a shared assignment further down.
                        ' A case that computes the value jumps straight to the assignment label.
                        ' Jumping to the label one line above it stores the fixed True or False
                        ' default instead.
                        Dim temp1, temp2, temp3, temp4, temp5, temp6, temp7, temp8, temp9, temp10, temp11, temp12, temp13 As Boolean
                        ' Case values are step ids in no useful order. Each step's successor is
                        ' whatever it assigns to state or nextState, so reading the cases from top
                        ' to bottom does not follow execution.
                        Select Case state
                            Case 103
                                notLocked2 = Not _isLocked2
                                nextState = 227
                                Exit Do
                            Case 85
                                ' Without a pending value, control jumps to Step50 and skips the
                                ' _forceValue line. With one, state 13 draws that line, and state
                                ' 108 reaches the same ShowDebug snapshot through the Step49 alias
                                ' when HasNoInstance returns True. Both routes then test ShowDebug
                                ' next.
                                If Not pendingFlag Then
                                    GoTo Step50
                                End If
                                state = 13
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 77
                                ' activeFlag comes from _isActive at state 187. Inactive clears
                                ' _isArmed at State32 and goes on to the corner line and the lines
                                ' chosen by _isLocked2. Active shows only the single line resolved
                                ' from 82024 and then reads the F key.
                                If Not activeFlag Then
                                    GoTo State32
                                End If
                                state = 249
                                Continue Do
                            Case 57
                                ' While _isDirty is set, the lock is not started. _hasChanged is
                                ' cleared instead, and the call can return True from state 242.
                                If dirtyFlag Then
                                    GoTo State51
                                End If
                                ' A clean state goes to State64, where _isLocked is sampled. With
                                ' HasNoInstance True, the lock test at state 86 follows; with
                                ' False, the Back test at state 29 follows.
                                state = 175
                                Continue Do
                            Case 137
                                GoTo Step62
                            Case 26
                                ' This second unlocked line sits just below the slot 02 line at
                                ' 0.485. Both are drawn before the Back read at Step84.
                                TextRenderer.Draw(HashLookup.Resolve(81692, HashLookup.TextResolver), 0.5, 0.52, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 45
                                Continue Do
                            Case 68
                                ' The layered block stacks downward: slot 04 at 0.375, slot 02
                                ' here at 0.425, then slot 05 at 0.47 once the outer loop resumes
                                ' at state 69.
                                TextRenderer.Draw(MessageFormatter.Concat(HashLookup.Resolve(82208, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot02), HashLookup.Resolve(82246, HashLookup.TextResolver), MessageFormatter.ConcatHandler), 0.5, 0.425, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                nextState = 69
                                Exit Do
                            Case 163
                                ' This step is reached when _elapsed already equals
                                ' currentSeconds, firstFlag is clear and GetInstance returns
                                ' Nothing. The blend step then runs only if _isBlending is already
                                ' set, so a pending blend is not lost on a repeated clock reading.
                                temp7 = _isBlending
                                GoTo Step112
                            ' This is an empty case. Like Exit Select, it falls into Step46 and
                            ' returns _isPaused.
                            Case 177
                            Case 104
                                ' secondCopy was taken from secondFlag at Step95 or Step96. A set
                                ' flag runs Dispatcher.Dispatch(Me, False) at state 189 before
                                ' _isArmed is sampled. A clear flag samples _isArmed directly at
                                ' Step48.
                                If Not secondCopy Then
                                    GoTo Step48
                                End If
                                state = 189
                                Continue Do
                            Case 211
                                ' A True pausedCheck means a tick is due, and State139 then
                                ' compares _elapsed with currentSeconds. A False one goes to state
                                ' 165 when GetInstance returns Nothing. That reaches the _isPaused
                                ' snapshot at Step77 and skips the blend and collapse steps.
                                If pausedCheck Then
                                    GoTo State139
                                End If
                                state = 165
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 122
                                ' An allowed sever runs Holder04 slot 06 before the X read.
                                ' Without it, the X read follows directly.
                                If severAllowed Then
                                    GoTo State260
                                End If
                                state = 137
                                Continue Do
                            Case 187
State187:
                                activeFlag = _isActive
                                state = 77
                                Continue Do
                            Case 70
                                ' notLocked comes from _isLocked at state 161. The locked route
                                ' leaves _isEnabled2 alone and reaches empty case 217 through the
                                ' outer loop. Both routes then end at Step46 and return _isPaused.
                                If notLocked Then
                                    GoTo State111
                                End If
                                nextState = 217
                                Exit Do
                            Case 219
                                ' _isFading set here is read back at state 231, on a tick that
                                ' lands on a multiple of _layerIndex, and is cleared at state 246.
                                ' After it is set, control reaches the _isEnabled2 test at Step89
                                ' when GetInstance returns Nothing.
                                _isFading = True
                                state = 44
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 167
                                GoTo Step47
                            Case 94
                                ' Message is drawn only while _isDisposed is False.
                                If notDisposed Then
                                    GoTo State173
                                End If
                                state = 146
                                Continue Do
                            Case 197
                                GoTo Step49
                            Case 158
                                ' detachCheck is False unless _hasPending was set and _detachKey
                                ' was down. A detach press leads to the OptionReader prompt;
                                ' without one, the debug key check at State80 follows.
                                If Not detachCheck Then
                                    GoTo State80
                                End If
                                state = 154
                                Continue Do
                            Case 230
                                ' F is read only in the active branch. A press runs Holder06 slot
                                ' 04 at state 113, and either way the bottom line at Step58
                                ' follows.
                                fKeyDown = KeyStates.IsPressed(System.Windows.Forms.Keys.F, KeyStates.IsPressedHandler)
                                nextState = 157
                                Exit Do
                            Case 119
                                GoTo Step51
                            Case 112
                                GoTo Step53
                            Case 46
                                ' ReadSeconds is applied to the TimeSpan just built at State256.
                                ' The value feeds both Mod tests against _layerIndex and the
                                ' _elapsed comparison at State139.
                                currentSeconds = TimeSpanReader.ReadSeconds(clockTime, TimeSpanReader.ReadSecondsHandler)
                                state = 199
                                Continue Do
                            Case 79
State79:
                                ' _isArmed is set True here even when it is already True from an
                                ' earlier call, because an armed pass without Back also reaches
                                ' the secondFlag check. State 73 then runs Holder06 slot 03 on
                                ' every re-arm.
                                _isArmed = True
                                state = 73
                                Continue Do
                            Case 208
                                ' Holder06 slot 05 runs before the branch. If HasNoInstance
                                ' returns False, state 72 clears _isLocked and then _isPaused. If
                                ' it returns True, empty case 186 returns _isPaused with the lock
                                ' fields unchanged.
                                Holder06.CallSlot(Me, Holder06.Holder06Slot05)
                                state = 72
                                If Not HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 186
                                Continue Do
                            Case 200
                                ' This is the unlocked-attachment variant of the 0.55 line. After
                                ' it, counterB is set and the slot 06 line at 0.595 follows. The
                                ' attached variant at State206 never draws that 0.595 line.
                                TextRenderer.Draw(MessageFormatter.Concat(HashLookup.Resolve(83166, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot02), HashLookup.Resolve(81618, HashLookup.TextResolver), MessageFormatter.ConcatHandler), 0.5, 0.55, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 107
                                Continue Do
                            Case 195
                                ScriptHelpers.Execute(ScriptHelpers.ExecuteHandler)
                                state = 81
                                Continue Do
                            Case 254
State254:
                                ' Back in the armed overlay clears _hasChanged here, and this same
                                ' call still reaches the secondFlag check. Unless it re-arms or
                                ' has a wound, DefaultState then sends it to state 259, and it
                                ' returns False.
                                _hasChanged = False
                                state = 168
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 36
                                ' armedNow picks the branch. Armed calls go through the dispatch
                                ' at state 118 into the overlay. Unarmed calls go straight to the
                                ' secondFlag arming check at Step94.
                                If Not armedNow Then
                                    GoTo Step94
                                End If
                                state = 118
                                Continue Do
                            Case 203
                                ' This wait is reached only when X was down in the timed overlay
                                ' and OptionReader answered True. Afterwards, Step65 samples
                                ' _isLocked exactly as it would have without the key press.
                                Delays.Wait(1000, Delays.WaitHandler)
                                state = 174
                                Continue Do
                            Case 237
                                GoTo Step97
                            Case 16
                                GoTo Step56
                            Case 124
                                ' The entity state is applied before the ped is cleared at state
                                ' 41. The collapse steps then follow in the order 41, 214, 35,
                                ' 131, 89, 195, 81, 49, 151, 6, 188, 156, 22.
                                EntityStateSetter.Apply(ModelLookup.GetPed(GameWorld.GetPlayer(GameWorld.GetPlayerHandler), ModelLookup.GetPedHandler), True, True, EntityStateSetter.ApplyHandler)
                                state = 41
                                Continue Do
                            Case 6
                                GTA.Native.Function.Call(Of Boolean)(CType(8306253829043839218UL, GTA.Native.Hash), New GTA.Native.InputArgument() {ArgFactory.FromString(HashLookup.Resolve(81942, HashLookup.TextResolver), ArgFactory.FromStringHandler), ArgValues.FromInt(0, ArgValues.FromIntHandler)})
                                state = 188
                                Continue Do
                            Case 20
                                _isPaused = False
                                state = 219
                                Continue Do
                            Case 121
                                TextRenderer.Draw(HashLookup.Resolve(83322, HashLookup.TextResolver), 0.5, 0.625, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 191
                                Continue Do
                            Case 204
                                GoTo Step99
                            Case 100
                                GoTo Step117
                            Case 97
                                ' The comparison is strictly greater than. 50 elapsed keeps the
                                ' lock and 51 ends it. The countdown at state 95 uses the same 50;
                                ' change both together.
                                timeExceeded = elapsedSeconds > 50
                                nextState = 78
                                Exit Do
                            Case 149
State149:
                                ' dirtyFlag is sampled only when fadingCheck is False. A fading
                                ' tick goes to state 246 and returns False before _isDirty is
                                ' looked at.
                                dirtyFlag = _isDirty
                                state = 57
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 1
State1:
                                temp2 = thirdFlag
                                GoTo Step100
                            Case 90
                                ' slotFlag is the result of Holder04 slot 07. False ends through
                                ' Step86 with animPlayed still False. True reaches state 93 when
                                ' HasNoInstance returns True; otherwise state 66 returns False.
                                If Not slotFlag Then
                                    GoTo Step86
                                End If
                                state = 66
                                If Not HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 93
                                Continue Do
                            Case 86
                                ' lockedFlag holds _isLocked. When it is clear, the lock is
                                ' started at State58. When it is set, state 88 returns True
                                ' without touching _frameCount or the timer fields.
                                If Not lockedFlag Then
                                    GoTo State58
                                End If
                                state = 88
                                Continue Do
                            ' This is an empty case; it falls into Step46 and returns _isPaused.
                            Case 239
                            Case 153
                                ' slotText holds the slot 08 text, and only the OptionReader
                                ' prompt built at state 223 reads it.
                                slotText = Holder08.ReadSlot(Me, Holder08.Holder08Slot08)
                                state = 223
                                Continue Do
                            Case 155
                                temp11 = KeyStates.IsPressed(_bleedKey, KeyStates.IsPressedHandler)
                                GoTo Step120
                            Case 99
State99:
                                optionEnabled = OptionReader.Read(Me, Holder08.ReadSlot(Me, Holder08.Holder08Slot01), OptionReader.ReadHandler)
                                state = 218
                                Continue Do
                            Case 127
                                GoTo Step59
                            Case 201
                                ' This follows _isDirty being set at State83. With _hasChanged now
                                ' clear, a following call that has no wound and does not arm
                                ' reaches state 259 from DefaultState and returns False.
                                _hasChanged = False
                                state = 161
                                Continue Do
                            Case 118
                                ' Armed calls dispatch here before _lastTime is checked. The
                                ' dispatch therefore runs even when state 62 then finds _lastTime
                                ' at 0.0 and drops the arm.
                                Dispatcher.Dispatch(Me, False, Dispatcher.DispatchHandler)
                                state = 62
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 145
                                GoTo State229
                            Case 206
State206:
                                TextRenderer.Draw(MessageFormatter.Concat(HashLookup.Resolve(83254, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot02), HashLookup.Resolve(81618, HashLookup.TextResolver), MessageFormatter.ConcatHandler), 0.5, 0.55, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 128
                                Continue Do
                            Case 17
                                ' Only State60 reaches this step. _isAttached2 is sampled again
                                ' here because a False layerCheck may come from _layerIndex alone,
                                ' so layerCheck cannot stand in for the attachment test.
                                notAttached = Not _isAttached2
                                state = 257
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 238
                                ' When debugFlag is True, State10 draws slot 07 at 0.625. When it
                                ' is False, control goes to the _lastTime zero check at state 170
                                ' if HasNoInstance returns False, or to State192's Message line if
                                ' it returns True.
                                If debugFlag Then
                                    GoTo State10
                                End If
                                state = 170
                                If Not HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 172
                                Continue Do
                            Case 136
                                _isArmed = False
                                state = 112
                                Continue Do
                            Case 38
                                If noLastTime Then
                                    GoTo State193
                                End If
                                state = 160
                                Continue Do
                            Case 102
                                ' HasWound is read once per call. The edge check, the _isFrozen
                                ' update and the DefaultState test all use this one snapshot, so
                                ' they cannot disagree within a call.
                                woundFlag = HasWound
                                nextState = 101
                                Exit Do
                            Case 114
                                ' debugCheck is True only with ShowDebug on and _debugKey down.
                                ' When it is False, control moves on to the Back read at State143,
                                ' which is the last key in the chain.
                                If debugCheck Then
                                    GoTo State184
                                End If
                                state = 181
                                Continue Do
                            Case 93
                                ' animPlayed is set only after Holder04 slot 07 returns True.
                                ' Step85 copies it into animPlayed2, and that copy selects the
                                ' one-second wait at State56.
                                animPlayed = True
                                state = 185
                                Continue Do
                            Case 120
                                ' The sever key in the armed overlay is read only while both
                                ' _isActive and _isLocked2 are False.
                                If Not _isActive Then
                                    GoTo State210
                                End If
                                state = 109
                                Continue Do
                            Case 182
                                GoTo Step61
                            Case 168
                                _isArmed = False
                                state = 244
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 14
                                ' This line is shown when ShowDebug is on in the short Caption
                                ' branch. It takes the 0.65 position that the non-debug route uses
                                ' for the Message line at State250.
                                TextRenderer.Draw(MessageFormatter.Concat(HashLookup.Resolve(82898, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot07), HashLookup.Resolve(82952, HashLookup.TextResolver), MessageFormatter.ConcatHandler), 0.5, 0.65, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 209
                                Continue Do
                            Case 34
                                GoTo State198
                            Case 248
State248:
                                ' This is the same box, size and colour as state 7. Keep the two
                                ' overlays in step.
                                BoxRenderer.Draw(0.5, 0.5, 0.8, 0.8, ColorBuilder.FromArgb(180, 0, 0, 0, ColorBuilder.FromArgbHandler), BoxRenderer.DrawHandler)
                                state = 253
                                Continue Do
                            Case 142
State142:
                                ' _detachKey is read only while _hasPending is set.
                                If _hasPending Then
                                    GoTo State50
                                End If
                                state = 212
                                Continue Do
                            Case 256
State256:
                                ' The value from GameClock.GetTime goes through
                                ' TimeConverter.FromMilliseconds into clockTime. This copy feeds
                                ' the tick tests, while the countdown at state 216 builds its own.
                                clockTime = TimeConverter.FromMilliseconds(GameClock.GetTime(GameClock.GetTimeHandler), TimeConverter.FromMillisecondsHandler)
                                state = 46
                                Continue Do
                            Case 88
                                ' This step handles a clean tick that finds the state already
                                ' locked. When HasNoInstance returns True, the call returns True
                                ' at once, with _frameCount and the pause fields as they were.
                                result = True
                                state = 205
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 37
                                ' The layered block starts here. When GetInstance returns Nothing,
                                ' control goes on to the slot 02 line at state 68; otherwise state
                                ' 57 runs the dirty test again with the stored dirtyFlag.
                                TextRenderer.Draw(MessageFormatter.Concat(HashLookup.Resolve(82110, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot04), HashLookup.Resolve(82172, HashLookup.TextResolver), MessageFormatter.ConcatHandler), 0.5, 0.375, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 68
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                state = 57
                                Continue Do
                            Case 173
State173:
                                ' This Message line at 0.625 belongs to the non-debug route of the
                                ' layered block. The short Caption branch draws the same joined
                                ' text at 0.65 at State250.
                                TextRenderer.Draw(BlipFactory.Join(HashLookup.Resolve(83020, HashLookup.TextResolver), Message, BlipFactory.JoinHandler), 0.5, 0.625, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 127
                                Continue Do
                            Case 147
                                severKeyDown = KeyStates.IsPressed(_severKey, KeyStates.IsPressedHandler)
                                state = 178
                                Continue Do
                            Case 32
State32:
                                ' Entering the stat overlay clears _isArmed. The next call
                                ' therefore skips the armed branch unless secondFlag re-arms it.
                                _isArmed = False
                                state = 241
                                Continue Do
                            Case 249
                                TextRenderer.Draw(HashLookup.Resolve(82024, HashLookup.TextResolver), 0.5, 0.5, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 230
                                Continue Do
                            Case 84
                                GoTo Step73
                            Case 255
State255:
                                ' canAct is True only on a rising edge: a wound now, while
                                ' _isFrozen still holds the previous call's False. A wound that
                                ' lasts across calls gives False from the second call on.
                                temp1 = Not _isFrozen
                                GoTo Step98
                            Case 18
                                ' The collapse sequence from state 124 runs only while _isActive
                                ' is False. When _isActive is True, control goes straight to the
                                ' paused check.
                                notActive = Not _isActive
                                state = 25
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 242
                                ' Dirty clean-up returns True here. _hasChanged was cleared at
                                ' State51 and GetInstance returned Nothing, so the lock start and
                                ' the overlay are skipped for this call.
                                result = True
                                state = 8
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 111
State111:
                                _isEnabled2 = False
                                state = 177
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 198
State198:
                                ' This is the only exit of the method. Every path stores a Boolean
                                ' in result before reaching it.
                                Return result
                            Case 54
                                GoTo Step58
                            Case 67
                                GoTo Step55
                            Case 234
                                GoTo State198
                            Case 210
State210:
                                If Not _isLocked2 Then
                                    GoTo State87
                                End If
                                state = 148
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 60
State60:
                                ' This short-branch line is joined from five parts by ArrayJoiner:
                                ' a resolved piece, Caption, a resolved piece, slot 04 and a
                                ' closing resolved piece, all centred at 0.5.
                                TextRenderer.Draw(ArrayJoiner.Join(New String() {HashLookup.Resolve(83062, HashLookup.TextResolver), Caption, HashLookup.Resolve(83102, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot04), HashLookup.Resolve(83136, HashLookup.TextResolver)}, ArrayJoiner.JoinHandler), 0.5, 0.5, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 17
                                Continue Do
                            Case 221
State221:
                                Delays.Wait(1000, Delays.WaitHandler)
                                state = 136
                                Continue Do
                            Case 8
                                GoTo State198
                            Case 62
                                ' An armed state with _lastTime still 0.0 is dropped at once.
                                ' _isArmed goes False and the call returns False without drawing
                                ' the overlay.
                                noLastTime = (_lastTime = 0.0)
                                state = 38
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 110
                                GoTo Step54
                            Case 66
                                ' False here means no overlay this call. Three routes share this
                                ' step: the dropped arm at State193, the True result of Holder04
                                ' slot 07 when HasNoInstance returns False, and Step67 when
                                ' GetInstance returns something.
                                result = False
                                nextState = 234
                                Exit Do
                            Case 194
                                If Not optionEnabled3 Then
                                    GoTo Step88
                                End If
                                state = 152
                                Continue Do
                            Case 125
                                ' logResult comes from Logger.Write with the slot 03 text. Step82
                                ' and Step83 are aliases of the same Back read, so both values
                                ' continue identically.
                                If Not logResult Then
                                    GoTo Step83
                                End If
                                state = 190
                                Continue Do
                            Case 115
State115:
                                Dispatcher.Dispatch(Me, False, Dispatcher.DispatchHandler)
                                nextState = 130
                                Exit Do
                            Case 251
                                GoTo Step71
                            Case 129
State129:
                                ' elapsedSeconds starts at 0 on the paused route. State 76
                                ' overwrites it only on the locked route through state 216.
                                elapsedSeconds = 0
                                state = 116
                                Continue Do
                            Case 59
                                GoTo State198
                            Case 209
                                GoTo Step73
                            Case 229
State229:
                                ' This is the locked-out overlay: slot 03 text at the centre. The
                                ' outer loop then resumes at state 16, which jumps to the bottom
                                ' line at Step56.
                                TextRenderer.Draw(Holder08.ReadSlot(Me, Holder08.Holder08Slot03), 0.5, 0.5, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                nextState = 16
                                Exit Do
                            Case 123
                                GoTo Step63
                            Case 189
                                Dispatcher.Dispatch(Me, False, Dispatcher.DispatchHandler)
                                state = 167
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 108
                                ' counterA was set to 3 at state 52, so this makes it 4. If
                                ' HasNoInstance returns False, control goes to state 103 instead
                                ' of Step49's ShowDebug test.
                                counterA = CShort(counterA + 1)
                                state = 197
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 103
                                Continue Do
                            Case 236
State236:
                                ' layerCheck needs _layerIndex above 0 and _isAttached2 clear.
                                ' Only then is the full block from state 37 drawn; otherwise the
                                ' shorter Caption line at state 60 is drawn.
                                temp10 = _layerIndex > 0
                                GoTo Step118
                            Case 235
State235:
                                If Not _isAttached2 Then
                                    GoTo State236
                                End If
                                state = 100
                                Continue Do
                            Case 144
                                ' result is False here. When GetInstance returns Nothing, state
                                ' 169 returns it; otherwise state 29 runs the Back test with
                                ' result already False.
                                result = False
                                state = 169
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                state = 29
                                Continue Do
                            Case 89
                                NativeInvoker.Invoke(CType(13330284274827555877UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromEntity(ModelLookup.GetPed(GameWorld.GetPlayer(GameWorld.GetPlayerHandler), ModelLookup.GetPedHandler), NativeArgs.FromEntityHandler)}, NativeInvoker.InvokeHandler)
                                state = 195
                                Continue Do
                            Case 180
                                ' After this step, a later pass with the same clock reading fails
                                ' State139's comparison. If HasNoInstance returns False, control
                                ' continues to state 18; if it returns True, control jumps to the
                                ' fading test at state 106.
                                _elapsed = currentSeconds
                                state = 18
                                If Not HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 106
                                Continue Do
                            Case 48
                                ' Back closes the armed overlay: it clears _hasChanged and
                                ' _isArmed, then continues to the secondFlag check. With
                                ' secondFlag set and a nonzero _lastTime, the same call can arm
                                ' again.
                                If backKeyDown Then
                                    GoTo State254
                                End If
                                state = 171
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 140
                                If _layerIndex <= 0 Then
                                    GoTo Step119
                                End If
                                state = 155
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 56
                                Continue Do
                            Case 223
                                ' The prompt text joins six parts: three resolved strings
                                ' interleaved with _boneName formatted by SettingFormatter,
                                ' slotText and Collider. OptionReader's answer lands in
                                ' optionEnabled3.
                                optionEnabled3 = OptionReader.Read(Me, ArrayJoiner.Join(New String() {HashLookup.Resolve(83430, HashLookup.TextResolver), SettingFormatter.Format(Me, _boneName, SettingFormatter.FormatHandler), HashLookup.Resolve(83586, HashLookup.TextResolver), slotText, HashLookup.Resolve(83604, HashLookup.TextResolver), Collider}, ArrayJoiner.JoinHandler), OptionReader.ReadHandler)
                                state = 194
                                Continue Do
                            Case 3
                                ' The bleed key clears _hasChanged and runs Holder06 slot 05
                                ' before the lock-release steps.
                                If Not bleedCheck Then
                                    GoTo State142
                                End If
                                state = 166
                                Continue Do
                            Case 202
                                GoTo State198
                            Case 53
                                If Not debugFlag2 Then
                                    GoTo State245
                                End If
                                state = 14
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 11
                                ' notLocked3, taken from _isLocked2, chooses between the stat
                                ' lines and the overlay that shows only slot 03. If HasNoInstance
                                ' returns False, state 245 goes straight to the Message line and
                                ' skips both.
                                notLocked3 = Not _isLocked2
                                state = 252
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 245
                                Continue Do
                            Case 9
State9:
                                ' This is the unlocked armed-overlay line at 0.485: two resolved
                                ' strings around slot 02. Its suffix, resolved from 81618, is the
                                ' same one used by both 0.55 lines.
                                TextRenderer.Draw(MessageFormatter.Concat(HashLookup.Resolve(81534, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot02), HashLookup.Resolve(81618, HashLookup.TextResolver), MessageFormatter.ConcatHandler), 0.5, 0.485, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 26
                                Continue Do
                            Case 5
                                ' This is the timed-overlay header at 0.3, in the same position as
                                ' the armed header at state 253. The sever read follows
                                ' immediately, with no _isActive or _isLocked2 gate.
                                TextRenderer.Draw(HeaderText, 0.5, 0.3, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 147
                                Continue Do
                            Case 174
                                GoTo Step65
                            Case 63
                                ' This step is reached only through the outer loop from Step91
                                ' when _isEnabled2 is clear. changedCheck then equals _hasChanged.
                                temp9 = _hasChanged
                                GoTo Step116
                            Case 164
                                ' This line is drawn on the unattached short branch only. Slot 06
                                ' sits at 0.595, between the 0.55 line and the debug or Message
                                ' line at 0.65.
                                TextRenderer.Draw(MessageFormatter.Concat(HashLookup.Resolve(82326, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot06), HashLookup.Resolve(83202, HashLookup.TextResolver), MessageFormatter.ConcatHandler), 0.5, 0.595, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 228
                                Continue Do
                            Case 4
State4:
                                ' With _isBlending cleared, a later pass needs a clock multiple of
                                ' _layerIndex, or firstFlag with _isPaused set, to tick, unless
                                ' _isBlending is set again. If HasNoInstance returns False, the
                                ' outer loop resumes at nextState 213 and this step runs again.
                                _isBlending = False
                                state = 180
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 80
State80:
                                ' The debug key is read only while ShowDebug is on.
                                If Not ShowDebug Then
                                    GoTo Step123
                                End If
                                state = 96
                                Continue Do
                            Case 47
                                ' This is the same OptionReader call and slot 01 text as State99.
                                ' Here the answer only chooses between the one-second wait at
                                ' state 203 and going straight to Step66.
                                optionEnabled2 = OptionReader.Read(Me, Holder08.ReadSlot(Me, Holder08.Holder08Slot01), OptionReader.ReadHandler)
                                state = 243
                                Continue Do
                            Case 24
                                ' This is the same X key and the same slot 01 read as in the armed
                                ' overlay. Here a True answer only waits one second; _isArmed is
                                ' not touched.
                                If Not xKeyDown2 Then
                                    GoTo Step67
                                End If
                                state = 47
                                Continue Do
                            Case 15
                                If Not layerCheck Then
                                    GoTo State60
                                End If
                                state = 37
                                Continue Do
                            Case 179
                                ' firstFlag forces the blend step even when _elapsed equals
                                ' currentSeconds. Without it, _isBlending decides at state 163
                                ' when GetInstance returns Nothing; otherwise State10 draws the
                                ' slot 07 line.
                                If firstFlag Then
                                    GoTo Step111
                                End If
                                state = 163
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                state = 10
                                Continue Do
                            Case 178
                                ' In the timed overlay, sever is read directly, without the
                                ' _isActive and _isLocked2 conditions of the armed overlay, and is
                                ' followed by the X read.
                                If Not severKeyDown Then
                                    GoTo Step52
                                End If
                                state = 27
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 22
                                ' The effect is spawned on every pass that reaches this step. The
                                ' non-blend branch of state 213 also leads here, not only the
                                ' collapse sequence.
                                ExplosionSpawner.Spawn(ModelLookup.GetPed(GameWorld.GetPlayer(GameWorld.GetPlayerHandler), ModelLookup.GetPedHandler), HashLookup.Resolve(54590, HashLookup.TextResolver), HashLookup.Resolve(20754, HashLookup.TextResolver), New GTA.Math.Vector3(0.1F, -0.1F, -0.1F), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, ExplosionSpawner.SpawnHandler)
                                state = 135
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 116
                                ' lockedFlag2 decides whether the countdown is computed. Only a
                                ' locked state reads the clock again at state 216 and measures
                                ' elapsed time against _frameCount.
                                lockedFlag2 = _isLocked
                                state = 134
                                Continue Do
                            Case 169
                                GoTo State198
                            Case 193
State193:
                                _isArmed = False
                                state = 66
                                Continue Do
                            Case 152
                                Logger.Write(HashLookup.Resolve(83628, HashLookup.TextResolver), HeaderText, False, HashLookup.Resolve(19844, HashLookup.TextResolver), True, 0.3, 0, 80, HashLookup.Resolve(19852, HashLookup.TextResolver), 0, Logger.WriteHandler)
                                state = 150
                                Continue Do
                            Case 72
                                ' Once _isLocked and then _isPaused are clear, a later pass that
                                ' samples _isPaused at Step77 gets False. That pass then returns
                                ' through empty case 71.
                                _isLocked = False
                                state = 20
                                Continue Do
                            Case 41
                                ' The cleanup chain is also entered from state 76 when
                                ' HasNoInstance returns False, so it can start from the countdown
                                ' route as well as from state 124.
                                EntityCleanup.Clear(ModelLookup.GetPed(GameWorld.GetPlayer(GameWorld.GetPlayerHandler), ModelLookup.GetPedHandler), EntityCleanup.ClearHandler)
                                state = 214
                                Continue Do
                            Case 91
                                If notDisposed2 Then
                                    GoTo State250
                                End If
                                state = 84
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 207
                                GoTo DefaultState
                            Case 166
                                _hasChanged = False
                                state = 208
                                Continue Do
                            Case 151
                                GTA.Native.Function.Call(Of Boolean)(CType(18303473030733143449UL, GTA.Native.Hash), New GTA.Native.InputArgument() {ArgFactory.FromString(HashLookup.Resolve(81942, HashLookup.TextResolver), ArgFactory.FromStringHandler), ArgValues.FromInt(0, ArgValues.FromIntHandler)})
                                state = 6
                                Continue Do
                            Case 172
                                GoTo State192
                            Case 188
                                ' If GetInstance returns something, the outer loop goes back to
                                ' state 49, because state 81 last wrote nextState. The three
                                ' native calls then run again before the sound.
                                Delays.Wait(0, Delays.WaitHandler)
                                state = 156
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 7
                                BoxRenderer.Draw(0.5, 0.5, 0.8, 0.8, ColorBuilder.FromArgb(180, 0, 0, 0, ColorBuilder.FromArgbHandler), BoxRenderer.DrawHandler)
                                state = 5
                                Continue Do
                            Case 241
                                TextRenderer.Draw(HashLookup.Resolve(81482, HashLookup.TextResolver), 0.75, 0.15, Nothing, False, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 11
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 170
                                ' This step is reached from state 130 and, when HasNoInstance
                                ' returns False, from state 238 in the layered overlay. In both
                                ' cases a zero _lastTime ends the call with False at state 75.
                                If Not lastTimeZero Then
                                    GoTo State256
                                End If
                                state = 75
                                Continue Do
                            Case 81
                                ' With nextState set to 49 here, any Exit Do in states 49, 188, 22
                                ' or 135 resumes the sequence at 49 rather than at an earlier
                                ' step.
                                PedAnimator.Play(ModelLookup.GetPed(GameWorld.GetPlayer(GameWorld.GetPlayerHandler), ModelLookup.GetPedHandler), HashLookup.Resolve(81876, HashLookup.TextResolver), HashLookup.Resolve(81906, HashLookup.TextResolver), 8.0, Game.Animation.animFlags.normal, False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.PlayHandler)
                                nextState = 49
                                Exit Do
                            Case 196
                                ' Only a new wound sets _hasChanged. The key handlers below clear
                                ' it again once a key has been acted on.
                                _hasChanged = True
                                state = 133
                                Continue Do
                            Case 227
                                If notLocked2 Then
                                    GoTo State9
                                End If
                                state = 82
                                Continue Do
                            Case 146
                                GoTo Step60
                            Case 159
                                debugFlag2 = ShowDebug
                                state = 53
                                Continue Do
                            Case 96
                                temp13 = KeyStates.IsPressed(_debugKey, KeyStates.IsPressedHandler)
                                GoTo Step124
                            Case 133
                                GoTo Step68
                            Case 64
State64:
                                lockedFlag = _isLocked
                                state = 29
                                If Not HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 86
                                Continue Do
                            Case 215
                                ' When hasLastTime is True, the call re-arms and returns True
                                ' through states 79, 73 and 21 when HasNoInstance returns True at
                                ' 21. When it is False, the call leaves through the outer loop to
                                ' state 207, which jumps to DefaultState.
                                If hasLastTime Then
                                    GoTo State79
                                End If
                                nextState = 207
                                Exit Do
                            Case 101
                                If woundFlag Then
                                    GoTo State255
                                End If
                                state = 237
                                Continue Do
                            Case 258
                                GoTo Step79
                            Case 39
                                If Not fadingCheck Then
                                    GoTo State149
                                End If
                                state = 246
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 226
                                GoTo Step70
                            Case 231
                                ' fadingCheck copies _isFading only on a tick that lands on a
                                ' multiple of _layerIndex, which is the case where state 106 falls
                                ' through to here.
                                temp8 = _isFading
                                GoTo Step114
                            Case 98
                                GoTo Step72
                            Case 109
                                GoTo Step101
                            Case 240
                                ' When lockedFlag3 is set, the countdown at state 95 is drawn and
                                ' then only the bottom line. When it is clear, control goes on to
                                ' the _isActive test at State187.
                                If Not lockedFlag3 Then
                                    GoTo State187
                                End If
                                state = 95
                                Continue Do
                            Case 135
                                GoTo Step74
                            Case 257
                                ' _isAttached2 picks which of two resolved prefixes precedes slot
                                ' 02 at Y 0.55.
                                If Not notAttached Then
                                    GoTo State206
                                End If
                                state = 200
                                Continue Do
                            Case 138
                                ' This is the last fixed line of the layered block, at 0.525. When
                                ' HasNoInstance returns True, counterA is set next. Otherwise the
                                ' outer loop resumes at state 69, the nextState written by state
                                ' 68, and redraws from the slot 05 line.
                                TextRenderer.Draw(HashLookup.Resolve(82592, HashLookup.TextResolver), 0.5, 0.525, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 52
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 113
                                Holder06.CallSlot(Me, Holder06.Holder06Slot04)
                                state = 123
                                Continue Do
                            Case 222
                                ' Without a wound, notChanged is Not _hasChanged. Step106 stores
                                ' it, and state 33 returns False when it is True.
                                temp5 = Not _hasChanged
                                GoTo Step106
                            Case 43
                                If Not changedCheck Then
                                    ' Exit Select leaves the Select and falls into Step46, ending
                                    ' the call with _isPaused.
                                    Exit Select
                                End If
                                state = 7
                                Continue Do
                            Case 165
                                GoTo Step77
                            Case 28
                                GoTo Step76
                            Case 25
                                If Not notActive Then
                                    GoTo Step75
                                End If
                                state = 124
                                Continue Do
                            Case 105
State105:
                                ' In the locked armed overlay, slot 03 goes to Logger.Write
                                ' instead of TextRenderer. Its return is turned into a Boolean by
                                ' BoolHelper.ToBoolean.
                                logResult = BoolHelper.ToBoolean(Logger.Write(Holder08.ReadSlot(Me, Holder08.Holder08Slot03), "", False, HashLookup.Resolve(19844, HashLookup.TextResolver), True, 0.3, 0, 80, HashLookup.Resolve(19852, HashLookup.TextResolver), 0, Logger.WriteHandler), BoolHelper.ToBooleanHandler)
                                nextState = 125
                                Exit Do
                            Case 199
                                ' currentSeconds and _layerIndex meet in a Double Mod. With
                                ' _layerIndex 5, seconds 10 and 15 tick and 12 does not. A
                                ' _layerIndex of 0 yields NaN, which never equals 0.0. In that
                                ' case only _isBlending or firstFlag can start the step.
                                If currentSeconds Mod _layerIndex = 0.0 Then
                                    GoTo Step109
                                End If
                                state = 233
                                Continue Do
                            Case 183
                                ' When thirdCopy is True, _isDirty is cleared at state 12. If
                                ' HasNoInstance then returns False, the outer loop resumes at
                                ' state 101, still the nextState written by state 102, and the
                                ' wound edge steps run again with _isFrozen already updated.
                                If Not thirdCopy Then
                                    GoTo Step96
                                End If
                                state = 12
                                Continue Do
                            Case 148
                                GoTo Step101
                            Case 232
                                ' animPlayed is reset before Holder04 slot 07 runs, so a False
                                ' result leaves it False at Step86.
                                animPlayed = False
                                state = 132
                                Continue Do
                            Case 161
                                notLocked = Not _isLocked
                                state = 70
                                Continue Do
                            Case 220
                                ' secondFlag arms only when _lastTime is nonzero. With 0.0,
                                ' hasLastTime is False and the call goes on to DefaultState.
                                temp4 = Not (_lastTime = 0.0)
                                GoTo Step104
                            Case 56
State56:
                                ' Besides the animPlayed route, this wait is reached from state
                                ' 140 when HasNoInstance returns False. The wait and the log line
                                ' at state 162 are therefore not limited to the debug key.
                                Delays.Wait(1000, Delays.WaitHandler)
                                state = 162
                                Continue Do
                            Case 12
                                _isDirty = False
                                state = 61
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 184
' The debug key clears _hasChanged and animPlayed. The result of Holder04 slot 07 then picks the
' next step.
State184:
                                _hasChanged = False
                                state = 232
                                Continue Do
                            Case 247
                                ' thirdFlag is consulted only while _isDirty is set. The clearing
                                ' itself happens at state 12. When the state is not dirty,
                                ' thirdCopy is False.
                                If _isDirty Then
                                    GoTo State1
                                End If
                                state = 204
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 29
                                ' This is the last key read. Back runs State83; without Back,
                                ' control reaches empty case 239 and returns _isPaused.
                                If backKeyDown2 Then
                                    GoTo State83
                                End If
                                state = 239
                                Continue Do
                            Case 126
                                ' When pausedFlag is False, empty case 71 returns _isPaused, which
                                ' is False as well, since nothing between Step77 and Step46
                                ' changes it. When pausedFlag is True, elapsedSeconds is reset and
                                ' control goes on to the lock test.
                                If pausedFlag Then
                                    GoTo State129
                                End If
                                state = 71
                                Continue Do
                            ' This is an empty case; it falls into Step46 and returns _isPaused.
                            Case 71
                            Case 134
                                ' An unlocked paused state skips the countdown and goes straight
                                ' to the _isEnabled2 test at Step91. A locked one reads the clock
                                ' at state 216 when HasNoInstance returns True.
                                If Not lockedFlag2 Then
                                    GoTo Step91
                                End If
                                state = 216
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 250
State250:
                                TextRenderer.Draw(BlipFactory.Join(HashLookup.Resolve(83020, HashLookup.TextResolver), Message, BlipFactory.JoinHandler), 0.5, 0.65, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 42
                                If Not HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 98
                                Continue Do
                            Case 205
                                GoTo State198
                            Case 212
                                GoTo Step121
                            Case 192
State192:
                                ' This step is reached from state 172 when ShowDebug is off in the
                                ' layered block and HasNoInstance returned True at state 238.
                                notDisposed = Not _isDisposed
                                state = 94
                                Continue Do
                            Case 228
                                counterB = CShort(counterB + 1)
                                state = 159
                                Continue Do
                            Case 55
                                ' Ending the window resets _frameCount, then clears _isLocked and
                                ' _isPaused and sets _isFading, through states 72, 20 and 219 in
                                ' that order.
                                _frameCount = 0
                                state = 72
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 132
                                slotFlag = Holder04.CallSlot(Me, Holder04.Holder04Slot07)
                                state = 90
                                Continue Do
                            Case 191
                                GoTo Step78
                            Case 13
                                ' _forceValue goes through NumberResolver rather than
                                ' TextResolver. The five parts are joined by ArrayJoiner in the
                                ' order shown.
                                TextRenderer.Draw(ArrayJoiner.Join(New String() {HashLookup.Resolve(82762, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot06), HashLookup.Resolve(82798, HashLookup.TextResolver), HashLookup.Resolve(_forceValue, HashLookup.NumberResolver), HashLookup.Resolve(82884, HashLookup.TextResolver)}, ArrayJoiner.JoinHandler), 0.5, 0.57, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 108
                                Continue Do
                            Case 233
                                ' With no clock multiple, a set _isBlending still makes
                                ' pausedCheck True. Otherwise firstFlag decides at state 65 when
                                ' HasNoInstance returns True.
                                If _isBlending Then
                                    GoTo Step109
                                End If
                                state = 65
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 175
                                GoTo State64
                            Case 31
                                TextRenderer.Draw(HashLookup.Resolve(82494, HashLookup.TextResolver), 0.5, 0.5, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 138
                                Continue Do
                            Case 224
                                ' After animPlayed, a one-second wait and a log line come before
                                ' the _isPaused return.
                                If animPlayed2 Then
                                    GoTo State56
                                End If
                                state = 251
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 80
                                Continue Do
                            Case 190
                                GoTo Step82
                            Case 52
                                counterA = 3
                                state = 40
                                Continue Do
                            Case 139
State139:
                                ' _elapsed holds the currentSeconds of the last blend step. A tick
                                ' therefore runs at most once per distinct clock reading, unless
                                ' firstFlag forces it.
                                If _elapsed <> currentSeconds Then
                                    GoTo Step111
                                End If
                                state = 162
                                If Not HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 179
                                Continue Do
                            Case 154
                                ' Detach clears _hasChanged, then asks OptionReader with text
                                ' built from _boneName, slotText and Collider. Either answer ends
                                ' the call with _isPaused; a True answer writes a log line first.
                                _hasChanged = False
                                ' This check is inverted compared with most others. When
                                ' GetInstance returns something, control goes to state 108, which
                                ' increments counterA and then tests ShowDebug. Only Nothing
                                ' reaches the prompt at state 153.
                                state = 108
                                If GetInstance() IsNot Nothing Then
                                    Continue Do
                                End If
                                state = 153
                                Continue Do
                            Case 35
                                AnimationControl.SetEnabled(ModelLookup.GetPed(GameWorld.GetPlayer(GameWorld.GetPlayerHandler), ModelLookup.GetPedHandler), False, AnimationControl.SetEnabledHandler)
                                state = 131
                                Continue Do
                            Case 51
State51:
                                _hasChanged = False
                                state = 100
                                ' When GetInstance returns something, control goes to state 100,
                                ' which forces layerCheck False and draws the short Caption
                                ' branch. When it returns Nothing, the call returns True at state
                                ' 242.
                                If GetInstance() IsNot Nothing Then
                                    Continue Do
                                End If
                                state = 242
                                Continue Do
                            ' This is an empty case; it falls into Step46 and returns _isPaused.
                            Case 186
                            Case 95
                                ' The countdown shows 50 minus elapsedSeconds: 12 elapsed shows
                                ' 38, and 50 elapsed shows 0.
                                TextRenderer.Draw(BlipFactory.Join(HashLookup.Resolve(81998, HashLookup.TextResolver), HashLookup.Resolve(50 - elapsedSeconds, HashLookup.NumberResolver), BlipFactory.JoinHandler), 0.5, 0.5, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 54
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 213
                                ' Without a blend step, control goes to the effect spawn before
                                ' the paused check.
                                If blendCheck Then
                                    GoTo State4
                                End If
                                state = 22
                                If Not HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 28
                                Continue Do
                            Case 107
                                counterB = 2
                                state = 164
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 141
                                ' X disarms only when OptionReader returns True for slot 01. The
                                ' one-second wait at state 221 runs before _isArmed is cleared.
                                ' Any other answer leaves the state armed.
                                If xKeyDown Then
                                    GoTo State99
                                End If
                                state = 67
                                Continue Do
                            Case 10
State10:
                                ' This uses the same strings and slot 07 as state 14; only the Y
                                ' differs between the two layer branches.
                                TextRenderer.Draw(MessageFormatter.Concat(HashLookup.Resolve(82898, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot07), HashLookup.Resolve(82952, HashLookup.TextResolver), MessageFormatter.ConcatHandler), 0.5, 0.625, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 42
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                ' If HasNoInstance returns False, control goes to the fading test
                                ' at state 39, using whatever fadingCheck already holds.
                                state = 39
                                Continue Do
                            Case 245
State245:
                                notDisposed2 = Not _isDisposed
                                state = 91
                                Continue Do
                            Case 246
                                ' A set _isFading is consumed on the next tick that reaches here.
                                ' It is cleared, and result becomes False.
                                _isFading = False
                                state = 144
                                Continue Do
                            Case 259
                                ' This step handles no wound and no _hasChanged, so result is
                                ' False. If HasNoInstance returns False, the outer loop resumes at
                                ' nextState 259, written by state 33, and this step repeats.
                                result = False
                                state = 59
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 171
                                GoTo Step93
                            Case 253
                                ' This is the armed header at 0.3, drawn over the box from state
                                ' 248. The sever gating at state 120 comes next.
                                TextRenderer.Draw(HeaderText, 0.5, 0.3, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 120
                                Continue Do
                            Case 176
                                ' With firstFlag, pausedCheck copies _isPaused. firstFlag alone
                                ' therefore does not force a tick while the state is not paused.
                                temp6 = _isPaused
                                GoTo Step108
                            Case 21
                                ' This is the shared True exit. Arming reaches it from state 73,
                                ' and the fading test reaches it from Step114 when GetInstance
                                ' returns something.
                                result = True
                                state = 34
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 78
                                ' When timeExceeded is False, the lock is kept and control goes to
                                ' the _isEnabled2 test at Step90. When it is True, the window ends
                                ' at state 55 if HasNoInstance returns True.
                                If Not timeExceeded Then
                                    GoTo Step90
                                End If
                                state = 55
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 162
                                ' This log line closes the animPlayed route, the state 140 route
                                ' and the State139 route when HasNoInstance returns False. All of
                                ' them then return _isPaused through Step70 when GetInstance
                                ' returns Nothing.
                                Logger.Write(HashLookup.Resolve(83836, HashLookup.TextResolver), HeaderText, False, HashLookup.Resolve(19844, HashLookup.TextResolver), True, 0.3, 0, 80, HashLookup.Resolve(19852, HashLookup.TextResolver), 0, Logger.WriteHandler)
                                state = 226
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 143
State143:
                                backKeyDown2 = KeyStates.IsPressed(System.Windows.Forms.Keys.Back, KeyStates.IsPressedHandler)
                                state = 29
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 185
                                GoTo Step85
                            Case 73
                                ' Arming runs Holder06 slot 03, then returns True straight away,
                                ' so the arming call draws no overlay.
                                Holder06.CallSlot(Me, Holder06.Holder06Slot03)
                                state = 21
                                Continue Do
                            Case 42
                                GoTo Step60
                            Case 160
                                GoTo State248
                            Case 260
State260:
                                Holder04.CallSlot(Me, Holder04.Holder04Slot06)
                                state = 182
                                Continue Do
                            Case 49
                                ' These three native calls and SoundPlayer.Play at state 156 all
                                ' take the string resolved from 81942, and the natives run first.
                                ' Their Boolean results are discarded, so a False return does not
                                ' stop the sequence.
                                GTA.Native.Function.Call(Of Boolean)(CType(3423943577717663365UL, GTA.Native.Hash), New GTA.Native.InputArgument() {ArgFactory.FromString(HashLookup.Resolve(81942, HashLookup.TextResolver), ArgFactory.FromStringHandler), ArgValues.FromInt(0, ArgValues.FromIntHandler)})
                                state = 151
                                Continue Do
                            Case 45
                                GoTo Step84
                            Case 225
                                ' _isEnabled2 is turned on after _isPaused. When GetInstance
                                ' returns Nothing, state 18 follows, so the collapse test runs in
                                ' the same call that started the lock.
                                _isEnabled2 = True
                                state = 18
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 87
State87:
                                temp3 = KeyStates.IsPressed(_severKey, KeyStates.IsPressedHandler)
                                GoTo Step102
                            Case 40
                                ' With _hasPending set, the line with slot 06 and _forceValue is
                                ' added at Y 0.57.
                                pendingFlag = _hasPending
                                state = 85
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 6
                                Continue Do
                            Case 69
                                TextRenderer.Draw(MessageFormatter.Concat(HashLookup.Resolve(82326, HashLookup.TextResolver), Holder08.ReadSlot(Me, Holder08.Holder08Slot05), HashLookup.Resolve(82362, HashLookup.TextResolver), MessageFormatter.ConcatHandler), 0.5, 0.47, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 31
                                Continue Do
                            Case 130
                                ' A zero _lastTime ends the call with False before the clock is
                                ' read.
                                lastTimeZero = (_lastTime = 0.0)
                                state = 170
                                Continue Do
                            Case 82
                                GoTo State105
                            Case 106
                                ' This is the tick test inverted: off a multiple of _layerIndex,
                                ' fadingCheck is False. With _layerIndex 0 the NaN result is <>
                                ' 0.0, so fadingCheck is always False.
                                If currentSeconds Mod _layerIndex <> 0.0 Then
                                    GoTo Step113
                                End If
                                state = 231
                                Continue Do
                            ' This is an empty case; it falls into Step46 and returns _isPaused.
                            Case 217
                            Case 218
                                ' When OptionReader answers False, _isArmed is kept, and the
                                ' corner line is still drawn through Step54 when HasNoInstance
                                ' returns True.
                                If optionEnabled Then
                                    GoTo State221
                                End If
                                state = 110
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 74
                                If Not canAct Then
                                    GoTo Step69
                                End If
                                state = 196
                                Continue Do
                            Case 150
                                GoTo Step87
                            Case 65
                                If Not firstFlag Then
                                    GoTo Step107
                                End If
                                state = 176
                                Continue Do
                            Case 83
State83:
                                ' Back in the timed overlay marks _isDirty and clears _hasChanged.
                                ' When _isLocked is clear, it also turns _isEnabled2 off. The
                                ' dirty mark stays until a call with thirdFlag set.
                                _isDirty = True
                                state = 201
                                Continue Do
                            Case 181
                                GoTo State143
                            Case 128
                                ' notDisposed3 is read only in the attached variant. The outer
                                ' loop resumes at state 30 to test it.
                                notDisposed3 = Not _isDisposed
                                nextState = 30
                                Exit Do
                            Case 117
                                ' Starting the lock mirrors ending it. Holder06 slot 03 runs
                                ' first. Then _frameCount goes back to 0, _isPaused becomes True
                                ' and _isEnabled2 becomes True.
                                _frameCount = 0
                                state = 92
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 44
                                GoTo Step89
                            Case 214
                                AnimationPlayer2.Play(BoneLookup.GetBone(ModelLookup.GetPed(GameWorld.GetPlayer(GameWorld.GetPlayerHandler), ModelLookup.GetPedHandler), BoneLookup.GetBoneHandler), AnimationPlayer2.PlayHandler)
                                state = 35
                                Continue Do
                            Case 23
State23:
                                TextRenderer.Draw(HashLookup.Resolve(83270, HashLookup.TextResolver), 0.5, 0.6, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                                state = 121
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 33
                                ' When notChanged is True, the call returns False at state 259.
                                ' When it is False, meaning a wound or a set _hasChanged, State115
                                ' runs Dispatcher.Dispatch(Me, False) and then enters the timer
                                ' path at state 130.
                                If Not notChanged Then
                                    GoTo State115
                                End If
                                nextState = 259
                                Exit Do
                            Case 50
State50:
                                temp12 = KeyStates.IsPressed(_detachKey, KeyStates.IsPressedHandler)
                                GoTo Step122
                            Case 58
State58:
                                Holder06.CallSlot(Me, Holder06.Holder06Slot03)
                                state = 117
                                Continue Do
                            Case 76
                                ' This is the clock seconds less _frameCount, for example 95 - 40
                                ' = 55 before Calculate. CInt then converts the result, rounding a
                                ' value ending in .5 to the nearest even integer.
                                elapsedSeconds = CInt(MathUtil2.Calculate(TimeSpanMath.GetTotal(clockTime, TimeSpanMath.SecondsHandler) - _frameCount, MathUtil2.CalculateHandler))
                                state = 41
                                If Not HasNoInstance() Then
                                    Continue Do
                                End If
                                state = 97
                                Continue Do
                            Case 75
                                result = False
                                state = 2
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 252
                                ' When _isLocked2 is set, the stats are skipped and only slot 03
                                ' is shown at the centre.
                                If notLocked3 Then
                                    GoTo State235
                                End If
                                state = 145
                                Continue Do
                            Case 244
                                GoTo Step92
                            Case 131
                                Delays.Wait(0, Delays.WaitHandler)
                                state = 89
                                Continue Do
                            Case 2
                                GoTo State198
                            Case 61
                                GoTo Step95
                            Case 216
                                ' The clock is read again here rather than reusing clockTime from
                                ' State256, so the countdown measures the time at this step.
                                clockTime = TimeConverter.FromMilliseconds(GameClock.GetTime(GameClock.GetTimeHandler), TimeConverter.FromMillisecondsHandler)
                                state = 76
                                Continue Do
                            Case 243
                                If Not optionEnabled2 Then
                                    GoTo Step66
                                End If
                                state = 203
                                Continue Do
                            Case 156
                                SoundPlayer.Play(-1, HashLookup.Resolve(81976, HashLookup.TextResolver), ModelLookup.GetPed(GameWorld.GetPlayer(GameWorld.GetPlayerHandler), ModelLookup.GetPedHandler), HashLookup.Resolve(81942, HashLookup.TextResolver), SoundPlayer.PlayHandler)
                                state = 22
                                Continue Do
                            Case 27
                                Holder04.CallSlot(Me, Holder04.Holder04Slot06)
                                state = 119
                                If GetInstance() Is Nothing Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 30
                                If notDisposed3 Then
                                    GoTo State23
                                End If
                                state = 258
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 92
                                _isPaused = True
                                nextState = 225
                                Exit Do
                            Case 19
                                ' When _isLocked2 is set, or _layerIndex is 0 or less, the bleed
                                ' key is not read and bleedCheck is False.
                                If _isLocked2 Then
                                    GoTo Step119
                                End If
                                state = 140
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                            Case 157
                                If Not fKeyDown Then
                                    GoTo Step64
                                End If
                                state = 113
                                Continue Do
                            Case Else
DefaultState:
                                ' With no wound and _hasChanged clear, there is nothing to do and
                                ' the call returns False. A wound skips the _hasChanged test.
                                If woundFlag Then
                                    GoTo Step105
                                End If
                                state = 222
                                If HasNoInstance() Then
                                    Continue Do
                                End If
                                Exit Do
                        End Select
' This is the shared exit for empty cases and Exit Select: result becomes the current _isPaused.
Step46:
                        result = _isPaused
                        state = 202
                        Continue Do
' Stacked labels are aliases for one step. Jumping to any of them runs the same code.
Step47:
Step48:
                        armedNow = _isArmed
                        state = 36
                        Continue Do
Step49:
Step50:
                        ' ShowDebug is sampled here for the layered block. State 159 samples it
                        ' separately for the short Caption branch.
                        debugFlag = ShowDebug
                        state = 238
                        If HasNoInstance() Then
                            Continue Do
                        End If
                        Exit Do
Step51:
Step52:
                        ' Both the sever and the no-sever routes of the timed overlay arrive here,
                        ' so X is read either way before the _isLocked sample.
                        xKeyDown2 = KeyStates.IsPressed(System.Windows.Forms.Keys.X, KeyStates.IsPressedHandler)
                        state = 24
                        Continue Do
Step53:
Step54:
Step55:
                        ' This line is drawn at 0.75, 0.15, with Nothing for the colour. Both the
                        ' disarm path and the overlay path draw it before reading _isLocked2.
                        TextRenderer.Draw(HashLookup.Resolve(81482, HashLookup.TextResolver), 0.75, 0.15, Nothing, False, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                        state = 103
                        If GetInstance() Is Nothing Then
                            Continue Do
                        End If
                        Exit Do
Step56:
Step57:
Step58:
                        ' This is the bottom overlay line, at Y 0.75. Every overlay branch ends
                        ' here and then moves on to the key reads starting at state 19.
                        TextRenderer.Draw(HashLookup.Resolve(81692, HashLookup.TextResolver), 0.5, 0.75, ColorFactory.Create(ColorFactory.CreateHandler), True, True, 0.3, 0, True, 80, TextRenderer.DrawHandler)
                        state = 19
                        Continue Do
Step59:
Step60:
                        ' Through Step81 and Step57, this jump chain ends at the bottom-line draw.
                        ' States 42, 127 and 146 all finish the overlay there.
                        GoTo Step81
Step61:
Step62:
                        ' X is read on every armed pass, whether or not the sever step ran.
                        xKeyDown = KeyStates.IsPressed(System.Windows.Forms.Keys.X, KeyStates.IsPressedHandler)
                        state = 141
                        Continue Do
Step63:
Step64:
                        ' Both F-key routes, press (state 123) and no press (state 157), reach the
                        ' bottom line through this jump.
                        GoTo Step58
Step65:
Step66:
Step67:
                        ' lockedFlag3 samples _isLocked after the X handling. When GetInstance
                        ' returns something, control goes to state 66 and a False result; when it
                        ' returns Nothing, control continues to state 240.
                        lockedFlag3 = _isLocked
                        state = 66
                        If GetInstance() IsNot Nothing Then
                            Continue Do
                        End If
                        state = 240
                        Continue Do
Step68:
Step69:
                        ' Both branches of the edge check end here. _isFrozen therefore mirrors
                        ' this call's woundFlag before anything else reads it.
                        _isFrozen = woundFlag
                        state = 247
                        Continue Do
Step70:
Step71:
                        GoTo Step46
Step72:
Step73:
                        GoTo Step80
Step74:
Step75:
Step76:
Step77:
                        ' This is the last join point of the timer path. The collapse end at state
                        ' 135, the active route at state 25, the no-blend route at state 28 and
                        ' state 165 all sample _isPaused here.
                        pausedFlag = _isPaused
                        state = 126
                        Continue Do
Step78:
Step79:
Step80:
Step81:
                        GoTo Step57
Step82:
Step83:
Step84:
                        ' Back is read here on every armed overlay pass, after either the unlocked
                        ' lines or the Logger write.
                        backKeyDown = KeyStates.IsPressed(System.Windows.Forms.Keys.Back, KeyStates.IsPressedHandler)
                        state = 48
                        If HasNoInstance() Then
                            Continue Do
                        End If
                        Exit Do
Step85:
Step86:
                        animPlayed2 = animPlayed
                        nextState = 224
                        Exit Do
Step87:
Step88:
                        GoTo Step46
Step89:
Step90:
Step91:
                        ' _isEnabled2 forces the overlay. Without it, the overlay needs
                        ' _hasChanged. With neither, the call returns _isPaused.
                        If _isEnabled2 Then
                            GoTo Step115
                        End If
                        nextState = 63
                        Exit Do
Step92:
Step93:
Step94:
                        ' In this method _isArmed becomes True only at State79, which needs a True
                        ' hasLastTime, and only state 220, reached with secondFlag set, can
                        ' produce that. Without secondFlag, Step103 forces it False and
                        ' DefaultState follows through state 215.
                        If Not secondFlag Then
                            GoTo Step103
                        End If
                        state = 220
                        If GetInstance() Is Nothing Then
                            Continue Do
                        End If
                        Exit Do
Step95:
Step96:
                        secondCopy = secondFlag
                        nextState = 104
                        Exit Do
Step97:
                        ' With no wound, canAct is False whatever _isFrozen holds.
                        temp1 = False
Step98:
                        canAct = temp1
                        state = 74
                        Continue Do
Step99:
                        temp2 = False
Step100:
                        thirdCopy = temp2
                        state = 183
                        Continue Do
Step101:
                        ' This label is entered from state 109 when _isActive is set and from
                        ' state 148 when _isLocked2 is set. Both make severAllowed False without
                        ' reading the key.
                        temp3 = False
Step102:
                        severAllowed = temp3
                        state = 122
                        Continue Do
Step103:
                        temp4 = False
Step104:
                        ' A False hasLastTime sends control through the outer loop to
                        ' DefaultState. If GetInstance returns something, the outer loop resumes
                        ' at the last nextState instead of at state 215.
                        hasLastTime = temp4
                        state = 215
                        If GetInstance() Is Nothing Then
                            Continue Do
                        End If
                        Exit Do
Step105:
                        temp5 = False
Step106:
                        notChanged = temp5
                        state = 33
                        Continue Do
Step107:
                        temp6 = False
Step108:
                        GoTo Step110
Step109:
                        ' This label is reached from a clock multiple at state 199 or from a set
                        ' _isBlending at state 233. Both make pausedCheck True.
                        temp6 = True
Step110:
                        pausedCheck = temp6
                        state = 211
                        Continue Do
Step111:
                        ' blendCheck becomes True in two ways: a changed clock reading at
                        ' State139, or firstFlag at state 179.
                        temp7 = True
Step112:
                        ' blendCheck chooses between State4, which clears _isBlending and records
                        ' _elapsed, and the effect spawn at state 22 when HasNoInstance returns
                        ' False.
                        blendCheck = temp7
                        nextState = 213
                        Exit Do
Step113:
                        temp8 = False
Step114:
                        fadingCheck = temp8
                        state = 21
                        If GetInstance() IsNot Nothing Then
                            Continue Do
                        End If
                        state = 39
                        Continue Do
Step115:
                        temp9 = True
Step116:
                        changedCheck = temp9
                        state = 43
                        Continue Do
Step117:
                        temp10 = False
Step118:
                        layerCheck = temp10
                        state = 15
                        Continue Do
Step119:
                        temp11 = False
Step120:
                        bleedCheck = temp11
                        state = 3
                        Continue Do
Step121:
                        temp12 = False
Step122:
                        ' If HasNoInstance returns False, state 74 runs the wound edge branch
                        ' again with this call's canAct instead of testing detachCheck.
                        detachCheck = temp12
                        state = 158
                        If HasNoInstance() Then
                            Continue Do
                        End If
                        state = 74
                        Continue Do
Step123:
                        temp13 = False
Step124:
                        debugCheck = temp13
                        ' Reaching Loop re-enters the Select with state 114, the same as Continue
                        ' Do.
                        state = 114
                    Loop
                Loop
            End Function

        End Class
    End Class
End Namespace
