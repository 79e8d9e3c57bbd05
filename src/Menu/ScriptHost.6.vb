' Runs the incident flow of the menu script host: Connect prepares a status value, RunSetup
' classifies it, and InitializeRandomState drives a timed climb phase. Connect copies _boneKey
' into _rawValue, and RunSetup later reads _rawValue as text and picks a branch by which resolved
' marker string it contains. That branch's result is kept in _fadeStart and _hitCount. RunSetup
' does nothing unless IsDead is set, and InitializeRandomState does nothing unless _isClimbing is
' set. Errors are caught inside the methods, reported, and not rethrown.
Namespace Menu
    Partial Public Class ScriptHost
        Partial Public Class Incidents
            Friend _boneName As Object
            ''' <summary>
            ''' Outcome code set by RunSetup: 0 for the first marker, or for a parsed hit count of
            ''' -1; -1 for the second and third markers; -2 when no marker matches.
            ''' </summary>
            Private _fadeStart As Double
            ''' <summary>
            ''' Parsed from the second ';'-separated field of the status. A value of -1 resets
            ''' _fadeStart to 0.
            ''' </summary>
            Private _hitCount As Integer
            ''' <summary>
            ''' Source of the status text. Connect copies it into _rawValue, and RunSetup tests it
            ''' for prefixes to choose a key/value read.
            ''' </summary>
            Private _boneKey As Object
            Public IsDead As Boolean
            Friend _bleedRate As Short
            Public CanBleed As Boolean
            Public IsGrounded As Boolean
            ''' <summary>
            ''' Status text that RunSetup classifies. It is assigned only by Connect, so Connect has
            ''' to run first for RunSetup to see a current value.
            ''' </summary>
            Private _rawValue As Object
            Private _isReady2 As Boolean
            Private _isClimbing As Boolean
            Private _startTime As Date
            Private _endTime As Date
            Private _frameIndex As Integer
            ''' <summary>
            ''' -666 marks that no climb delay has been drawn yet. Otherwise it holds the drawn
            ''' delay that InitializeRandomState compares with elapsed time.
            ''' </summary>
            Private _jitterOffset As Short
            Private _hasFailed As Boolean
            Friend _logPath As Object
            Friend _effectName As Object
            Public IsReady As Boolean
            Private _hasElapsed As Boolean
            Private _pulseCount As Integer
            Private _isConnected As Boolean

            ''' <summary>
            ''' Passing o as True stops the method right after the reset and invoker run, so none of
            ''' the status handling happens.
            ''' </summary>
            Public Sub RunSetup(Optional ByVal o As Boolean = False)
                Try
                    ' The whole body is guarded, so on a call where IsDead is False nothing is
                    ' reset or changed.
                    If IsDead Then
                        IsDead = False
                        _hasElapsed = False
                        IsReady = False
                        _isConnected = False
                        StatusFlags.Apply(Me, StatusFlags.ResetState)
                        ScriptInvoker2.Run(Me, o, ScriptInvoker2.RunTarget)
                        If o Then
                            Return
                        End If
                        Dim status As String = CStr(_rawValue)
                        ' This acts as a flag. Only the first-marker branch changes it to -1, and
                        ' that makes the active/done block below get skipped. Every other branch
                        ' leaves it at SKEL_ROOT.
                        Dim bone As GTA.Bone = GTA.Bone.SKEL_ROOT
                        If OptionReader.Test(status, HashLookup.Resolve(86224, HashLookup.StringTable), OptionReader.ContainsRule) Then
                            _fadeStart = 0R
                            bone = CType(-1, GTA.Bone)
                            If OptionReader.Test(status, HashLookup.Resolve(44034, HashLookup.StringTable), OptionReader.StartsRule) Then
                                ' The INI writes happen only when the status begins with the
                                ' prefix and splits into exactly three fields. The third field,
                                ' parts(2), is the value that gets stored.
                                Dim parts() As String = StringTools.SplitBy(status, New Char() {";"c}, StringTools.SplitTarget)
                                If parts.Count() = 3 Then
                                    Dim ini As New IniStorage.IniFile(Localizer.GetText(Me, Localizer.IniPath), "")
                                    IniWriter.WriteValue(ini, TextFormatter.AsText(ResourceLookup.GetValue(Me, ResourceLookup.SlotKey), TextFormatter.AsTextTarget), Localizer.GetText(Me, Localizer.SectionName), parts(2), IniWriter.WriteTarget)
                                    ConfigWriter.WriteFlag(ini, Localizer.GetText(Me, Localizer.FlagKey), Localizer.GetText(Me, Localizer.SectionName), True, ConfigWriter.FlagTarget)
                                    ' Dim stamp(4) gives five slots, 0 to 4. Slot 1 is the sum of
                                    ' two date parts taken before the conversion, so parts 3 and 4
                                    ' are stored as 7, not as two separate numbers.
                                    Dim stamp(4) As String
                                    stamp(0) = HashLookup.Resolve(EntityKeys.KeyOf(PathResolver.Current(PathResolver.CurrentTarget), EntityKeys.KeyTarget), HashLookup.NumberText)
                                    stamp(1) = HashLookup.Resolve(DateFormatter.Part(Clock.Now(Clock.NowTarget), DateFormatter.PartA) + DateFormatter.Part(Clock.Now(Clock.NowTarget), DateFormatter.PartB), HashLookup.NumberText)
                                    stamp(2) = HashLookup.Resolve(DateFormatter.Part(Clock.Now(Clock.NowTarget), DateFormatter.PartC), HashLookup.NumberText)
                                    stamp(3) = HashLookup.Resolve(DateFormatter.Part(Clock.Now(Clock.NowTarget), DateFormatter.PartD), HashLookup.NumberText)
                                    stamp(4) = HashLookup.Resolve(DateFormatter.Part(Clock.Now(Clock.NowTarget), DateFormatter.PartE), HashLookup.NumberText)
                                    IniWriter.WriteValue(ini, TextFormatter.AsText(ResourceLookup.GetValue(Me, ResourceLookup.StampKey), TextFormatter.AsTextTarget), Localizer.GetText(Me, Localizer.SectionName), ArrayJoiner.Join(stamp, ArrayJoiner.JoinTarget), IniWriter.WriteTarget)
                                    ' The path key is written only when its current value compares
                                    ' equal to empty. An existing path is kept.
                                    Dim isEmpty As Boolean = NativeInput.Compare(FileQuery.ReadValue(ini, TextFormatter.AsText(ResourceLookup.GetValue(Me, ResourceLookup.PathKey), TextFormatter.AsTextTarget), Localizer.GetText(Me, Localizer.SectionName), "", True, FileQuery.ReadTarget), "", False, NativeInput.CompareTarget) = 0
                                    If isEmpty Then
                                        IniWriter.WriteValue(ini, TextFormatter.AsText(ResourceLookup.GetValue(Me, ResourceLookup.PathKey), TextFormatter.AsTextTarget), Localizer.GetText(Me, Localizer.SectionName), CStr(_logPath), IniWriter.WriteTarget)
                                    End If
                                End If
                            End If
                        ElseIf OptionReader.Test(status, HashLookup.Resolve(87398, HashLookup.StringTable), OptionReader.ContainsRule) Then
                            _fadeStart = -1R
                            ' Unlike the third-marker branch, this one reads the count only when
                            ' the status starts with the prefix.
                            If OptionReader.Test(status, HashLookup.Resolve(44034, HashLookup.StringTable), OptionReader.StartsRule) Then
                                Dim fields() As String = StringTools.SplitBy(status, New Char() {";"c}, StringTools.SplitTarget)
                                ' If there is no second field, _hitCount keeps its earlier value,
                                ' and _fadeStart stays at -1.
                                If fields.Count() > 1 Then
                                    ' IntParser.Parse is outside any inner Try, so a field that
                                    ' fails to parse goes to the outer Catch. In that case the
                                    ' active/done block is skipped.
                                    _hitCount = IntParser.Parse(fields(1), IntParser.ParseTarget)
                                    If _hitCount = -1 Then
                                        _fadeStart = 0R
                                    End If
                                End If
                            End If
                        ElseIf OptionReader.Test(status, HashLookup.Resolve(87410, HashLookup.StringTable), OptionReader.ContainsRule) Then
                            _fadeStart = -1R
                            ' The count is read without the prefix check. A status like "x;5"
                            ' gives _hitCount 5, and "x;-1" switches _fadeStart to 0.
                            Dim values() As String = StringTools.SplitBy(status, New Char() {";"c}, StringTools.SplitTarget)
                            If values.Count() > 1 Then
                                _hitCount = IntParser.Parse(values(1), IntParser.ParseTarget)
                                If _hitCount = -1 Then
                                    _fadeStart = 0R
                                End If
                            End If
                            Logger.Write(HashLookup.Resolve(87420, HashLookup.StringTable), CStr(_logPath), False, HashLookup.Resolve(19844, HashLookup.StringTable), True, 0.3R, 0, 80, HashLookup.Resolve(19852, HashLookup.StringTable), 0, Logger.WriteTarget)
                        Else
                            ' An unrecognised status is reported both as a notification and in the
                            ' log, with the raw status text included.
                            _fadeStart = -2R
                            Notifications.Show(MessageFormatter.Format(CStr(_logPath), HashLookup.Resolve(25930, HashLookup.StringTable), status, MessageFormatter.FormatTarget), True, True, False, "", 0, Notifications.ShowTarget)
                            Logger.Write(BlipFactory.Combine(HashLookup.Resolve(85934, HashLookup.StringTable), status, BlipFactory.CombineTarget), CStr(_logPath), False, HashLookup.Resolve(19844, HashLookup.StringTable), True, 0.3R, 0, 80, HashLookup.Resolve(19852, HashLookup.StringTable), 0, Logger.WriteTarget)
                        End If
                        ' Only the second-marker, third-marker and no-match branches get here with
                        ' bone unchanged. Those are the cases that mark the host active.
                        If bone <> CType(-1, GTA.Bone) Then
                            StatusFlags.Apply(Me, StatusFlags.MarkActive)
                            ' _isConnected was cleared at the top of this call, so this block runs
                            ' unless one of the calls in between set it again.
                            If Not _isConnected Then
                                MessagePresenter.Show(Me, Localizer.GetText(Me, Localizer.NoticeText), Nothing, False, MessagePresenter.ShowTarget)
                                ScriptResolver.Resolve(Me, ScriptResolver.CurrentTarget)
                                If OptionReader.Test(_boneKey, TextFormatter.AsText(ListFormatter.Append(ResourceLookup.GetValue(Me, ResourceLookup.FirstPrefix), HashLookup.Resolve(44034, HashLookup.StringTable), ListFormatter.AppendTarget), TextFormatter.AsTextTarget), OptionReader.ContainsRule) Then
                                    Dim name As String = ""
                                    Dim speed As String = ""
                                    ConfigReader.ReadPair(Me, CStr(_boneKey), name, speed, ConfigReader.PairTarget)
                                    ' A failed speed lookup is swallowed and leaves _hasElapsed
                                    ' False. The parse on the following line has no such guard.
                                    Try
                                        _hasElapsed = AnimSpeedTable.Lookup(speed, AnimSpeedTable.LookupTarget) > 0R
                                    Catch ex As Exception
                                    End Try
                                    _pulseCount = IntParser.Parse(speed, IntParser.ParseTarget)
                                ElseIf OptionReader.Test(_boneKey, TextFormatter.AsText(ListFormatter.Append(ResourceLookup.GetValue(Me, ResourceLookup.SecondPrefix), HashLookup.Resolve(44034, HashLookup.StringTable), ListFormatter.AppendTarget), TextFormatter.AsTextTarget), OptionReader.ContainsRule) Then
                                    Dim key As String = ""
                                    Dim text As String = ""
                                    ConfigReader.ReadPair(Me, CStr(_boneKey), key, text, ConfigReader.PairTarget)
                                    Logger.Write(text, CStr(_logPath), False, HashLookup.Resolve(19844, HashLookup.StringTable), True, 0.3R, 0, 80, HashLookup.Resolve(19852, HashLookup.StringTable), 0, Logger.WriteTarget)
                                End If
                                ' MarkDone is applied after either prefix case, and also when
                                ' neither prefix matches.
                                StatusFlags.Apply(Me, StatusFlags.MarkDone)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Notifications.Show(MessageFormatter.Format(CStr(_logPath), HashLookup.Resolve(87466, HashLookup.StringTable), Converter.ToText(ex, Converter.ExceptionText), MessageFormatter.FormatTarget), True, True, False, "", 0, Notifications.ShowTarget)
                    Logger.Write(BlipFactory.Combine(HashLookup.Resolve(87522, HashLookup.StringTable), Converter.ToText(ex, Converter.ExceptionText), BlipFactory.CombineTarget), CStr(_logPath), False, HashLookup.Resolve(19844, HashLookup.StringTable), True, 0.3R, 0, 80, HashLookup.Resolve(19852, HashLookup.StringTable), 0, Logger.WriteTarget)
                End Try
            End Sub

            ''' <summary>
            ''' The result is True when the key matches the same marker that RunSetup's first branch
            ''' tests, and also when the preset name is chosen. In every other case it is False.
            ''' </summary>
            Public Function Connect(Optional ByVal o As Boolean = False) As Boolean
                Delayer.Show(Localizer.GetText(Me, Localizer.WaitText), 15000, Delayer.ShowTarget)
                Delays.Pause(10, Delays.PauseTarget)
                StatusFlags.Apply(Me, StatusFlags.MarkWaiting)
                ActionInvoker.Run(Me, o, False, ActionInvoker.RunTarget)
                ' A bone name equal to the resolved preset string skips the prompt. Instead it
                ' sets a fixed key and mirrors it into _rawValue.
                Dim isPreset As Boolean = NativeInput.Compare(Converter.ToText(_boneName, Converter.ObjectText), HashLookup.Resolve(87572, HashLookup.StringTable), False, NativeInput.CompareTarget) = 0
                If isPreset Then
                    _boneKey = HashLookup.Resolve(87640, HashLookup.StringTable)
                    _rawValue = _boneKey
                    Delayer.Show(HashLookup.Resolve(87666, HashLookup.StringTable), 1500, Delayer.ShowTarget)
                    Return True
                End If
                Dim isBlank As Boolean = NativeInput.Compare(Converter.ToText(_boneName, Converter.ObjectText), "", False, NativeInput.CompareTarget) = 0
                ' An empty bone name triggers a second invoker run, this time with the third
                ' argument True, before the prompt is shown.
                If isBlank Then
                    ActionInvoker.Run(Me, o, True, ActionInvoker.RunTarget)
                End If
                ' The prompt text is built from six parts in a fixed order: a holder text, the
                ' formatted bone name, a label, _bleedRate as text, another label, and the effect
                ' name.
                MessagePresenter.Show(Me, ArrayJoiner.Join(New String() {Holder01.GetText(Me, Holder01.Holder01Slot01), SettingFormatter.Format(Me, CStr(_boneName), SettingFormatter.FormatTarget), HashLookup.Resolve(87690, HashLookup.StringTable), HashLookup.Resolve(_bleedRate, HashLookup.NumberText), HashLookup.Resolve(87710, HashLookup.StringTable), CStr(_effectName)}, ArrayJoiner.JoinTarget), Nothing, True, MessagePresenter.ShowTarget)
                ScriptResolver.Resolve(Me, ScriptResolver.CurrentTarget)
                ' This copy is what gives RunSetup its input. Without it, RunSetup would classify
                ' whatever value was left from an earlier call.
                _rawValue = _boneKey
                Dim isFound As Boolean = OptionReader.Test(_rawValue, HashLookup.Resolve(86224, HashLookup.StringTable), OptionReader.ContainsRule)
                If isFound Then
                    Delayer.Show(HashLookup.Resolve(87666, HashLookup.StringTable), 1500, Delayer.ShowTarget)
                    Return True
                End If
                Delayer.Show(HashLookup.Resolve(87736, HashLookup.StringTable), 1500, Delayer.ShowTarget)
                Return False
            End Function

            ''' <summary>
            ''' Returns the resolved string. If the lookup throws, it returns an empty string
            ''' instead.
            ''' </summary>
            Friend Function ReadStatus() As Object
                Dim result As Object
                Try
                    result = HashLookup.Resolve(87748, HashLookup.StringTable)
                Catch ex As Exception
                    result = ""
                End Try
                Return result
            End Function

            ''' <summary>
            ''' Called repeatedly while _isClimbing is set. The first call draws a delay, and a
            ''' later call ends the climb once the elapsed time passes that delay.
            ''' </summary>
            Private Sub InitializeRandomState()
                If _isClimbing Then
                    If _jitterOffset = -666 Then
                        ' Both generators in this method are seeded from the same clock part. If
                        ' that part has the same value on both calls, they produce the same
                        ' sequence.
                        Dim seeded As New Random(DateFormatter.Part(Clock.Now(Clock.NowTarget), DateFormatter.PartA))
                        ' The draw is bounded by 5 and 11. Once stored, it replaces the -666
                        ' sentinel, so later calls take the elapsed-time branch.
                        _jitterOffset = CShort(ArrayHelper.NextIn(seeded, 5, 11, ArrayHelper.NextTarget))
                        _startTime = Clock.Now(Clock.NowTarget)
                    ElseIf TimeSpanMath.Part(TimeMath.Subtract(Clock.Now(Clock.NowTarget), _startTime, TimeMath.SubtractTarget), TimeSpanMath.PartTarget) > _jitterOffset Then
                        ' Clearing the flag first means later calls return immediately, even if
                        ' the reporting below fails.
                        _isClimbing = False
                        Dim generator As New Random(DateFormatter.Part(Clock.Now(Clock.NowTarget), DateFormatter.PartA))
                        _endTime = Clock.Now(Clock.NowTarget)
                        _frameIndex = ArrayHelper.NextIn(generator, 19, 35, ArrayHelper.NextTarget)
                        Try
                            ActionInvoker.Run(Me, False, False, ActionInvoker.RunTarget)
                            ' The first message is used when either condition is missing. The
                            ' second is used only when both CanBleed and IsGrounded are True.
                            If Not CanBleed OrElse Not IsGrounded Then
                                MessagePresenter.Show(Me, ArrayJoiner.Join(New String() {ScriptResolver.Resolve(Me, ScriptResolver.NameTarget), HashLookup.Resolve(88004, HashLookup.StringTable), SettingFormatter.Format(Me, CStr(_boneName), SettingFormatter.FormatTarget), HashLookup.Resolve(87710, HashLookup.StringTable), CStr(_effectName)}, ArrayJoiner.JoinTarget), Nothing, False, MessagePresenter.ShowTarget)
                            Else
                                MessagePresenter.Show(Me, ArrayJoiner.Join(New String() {ScriptResolver.Resolve(Me, ScriptResolver.NameTarget), HashLookup.Resolve(88038, HashLookup.StringTable), SettingFormatter.Format(Me, CStr(_boneName), SettingFormatter.FormatTarget), HashLookup.Resolve(87710, HashLookup.StringTable), CStr(_effectName)}, ArrayJoiner.JoinTarget), Nothing, False, MessagePresenter.ShowTarget)
                            End If
                        Catch ex As Exception
                            ' Records that the action or the message failed. Execution still
                            ' continues, so the line after this still runs.
                            _hasFailed = True
                        End Try
                        ' Set whether or not the try block succeeded, so it marks that the climb
                        ' has ended, not that it succeeded.
                        _isReady2 = True
                    End If
                End If
            End Sub
        End Class
    End Class
End Namespace
