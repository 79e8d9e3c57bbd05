' Runs one frame of an on-screen panel. It tracks visibility and key presses, and can fire a timed
' sequence of game calls on an entity. Shared Boolean fields carry state between frames:
' _isScripted holds the last frame's visibility, _isFrozen keeps the panel up after visibility
' drops, _isBurning selects a separate panel path, and _isBoneDrawn, _isLimbRemoved and
' _isHeadRemoved describe the sequence. Each tick moves through up to four stages in a fixed
' order: visibility bookkeeping, the _isBurning panel, the timed trigger, and the main panel with
' its key dispatch. Many stages can return early.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Drawing
Namespace Menu
Partial Public Class ScriptHost
    Partial Public Class Incidents
        ''' <summary>
        ''' NoInlining keeps this method as its own stack frame instead of letting the JIT merge it
        ''' into callers.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Function RunMenuTick(Optional ByVal force As [Boolean] = False, Optional ByVal started As [Boolean] = False, Optional ByVal clearRagdoll As [Boolean] = False) As Object
            Dim visible As [Boolean]
            Dim seconds As [Double]
            Dim stamp As TimeSpan
            Dim counter As Integer
            Dim lineIndex As Int16
            Dim rowIndex As Int16
            Dim label As String
            Dim confirmed As [Boolean]

            ' Visibility is read once so every check in this tick agrees. On a rising edge (now
            ' visible, last tick not), _isFrozen is set, which keeps the panel alive through the
            ' visibility check further down.
            visible = IsVisibleBody
            If visible AndAlso Not _isScripted Then
                _isFrozen = True
            End If
            _isScripted = visible
            ' _isRagdoll is only ever cleared here by request. It is otherwise set by the Back key
            ' in the main panel and acted on in the timed stage.
            If _isRagdoll AndAlso clearRagdoll Then
                _isRagdoll = False
            End If
            ' With started, Dispatcher.ldj runs before the _isBurning stage, so it can run two or
            ' three times in one tick on that path.
            If started Then
                Dispatcher.ldj(Me, False, Dispatcher.lcw)
            End If
            ' This panel path draws its own backdrop, texts and key handling. It still falls
            ' through to the later stages unless _fadeStart is zero.
            If _isBurning Then
                Dispatcher.ldj(Me, False, Dispatcher.lcw)
                ' The exact Double comparison with 0.0 ends the _isBurning path and the whole tick
                ' with False.
                If _fadeStart = 0.0 Then
                    _isBurning = False
                    Return False
                End If
                ' This is the same backdrop and header text that the main panel draws when
                ' _isLimbRemoved or _isFrozen is set.
                su.jus(0.5, 0.5, 0.8, 0.8, ColorBuilder.ijt(180, 0, 0, 0, ColorBuilder.ijs), su.jur)
                sv.juu(DirectCast(_logPath, String), 0.5, 0.3, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                ' Unlike the fire key in the main panel, this one is ignored while _isTorsoRemoved
                ' or _isExploding is set.
                If Not _isTorsoRemoved AndAlso Not _isExploding AndAlso KeyStates.ioa(_fireKey, KeyStates.iny) Then
                    StateQuery.kua(Me, StateQuery.ktv)
                End If
                If KeyStates.ioa(System.Windows.Forms.Keys.X, KeyStates.iny) Then
                    ' _isBurning is cleared only when OptionReader.irm returns True, and that
                    ' happens after the 1000 delay.
                    If OptionReader.irm(Me, ScriptResolver.kza(Me, ScriptResolver.kyu), OptionReader.irj) Then
                        Delays.ihm(1000, Delays.ihd)
                        _isBurning = False
                    End If
                End If
                sv.juu(HashLookup.iaj(81482, HashLookup.iag), 0.75, 0.15, New Color(), False, True, 0.3, 0, True, 80, sv.jut)
                ' The lower texts depend on _isExploding. When it is set, a Logger.iue result is
                ' passed through BoolHelper.ijz instead of drawing two lines.
                If Not _isExploding Then
                    sv.juu(MessageFormatter.ifs(HashLookup.iaj(81534, HashLookup.iag), ScriptResolver.kza(Me, ScriptResolver.kyv), HashLookup.iaj(81618, HashLookup.iag), MessageFormatter.ifr), 0.5, 0.485, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                    sv.juu(HashLookup.iaj(81692, HashLookup.iag), 0.5, 0.52, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                Else
                    BoolHelper.ijz(Logger.iue(ScriptResolver.kza(Me, ScriptResolver.kyw), "", False, HashLookup.iaj(19844, HashLookup.iag), True, 0.3, 0, 80, HashLookup.iaj(19852, HashLookup.iag), 0, Logger.iud), BoolHelper.ijy)
                End If
                ' Back closes this path by clearing both flags. The tick then continues, so the
                ' check just below can re-arm _isBurning in the same frame.
                If KeyStates.ioa(System.Windows.Forms.Keys.Back, KeyStates.iny) Then
                    _isFrozen = False
                    _isBurning = False
                End If
            End If
            ' While started and _fadeStart is nonzero, _isBurning is set again and the tick
            ' returns True before the timed stage is reached.
            If started AndAlso Not (_fadeStart = 0.0) Then
                _isBurning = True
                StatusFlags.lgy(Me, StatusFlags.lgf)
                Return True
            End If
            ' Neither visible nor held open by _isFrozen, so there is nothing to draw or trigger.
            If Not visible AndAlso Not _isFrozen Then
                Return False
            End If
            Dispatcher.ldj(Me, False, Dispatcher.lcw)
            If _fadeStart = 0.0 Then
                Return False
            End If
            ' The current TimeSpan is reduced to the Double seconds that drives the boundary test
            ' and the _fadeTime guard below.
            stamp = aai.kwg(adg.lhc(adg.lhb), aai.kwf)
            seconds = TimeSpanReader.igf(stamp, TimeSpanReader.ige)
            ' The trigger fires on a multiple of _hitCount, on a pending _isBleeding, or on force
            ' while _isBoneDrawn. Example: with _hitCount 30, seconds 60 gives 60 Mod 30 = 0 and
            ' fires, while 61 gives 1 and does not. If _hitCount is 0, the Double Mod yields NaN,
            ' so only the other two conditions can fire.
            If seconds Mod _hitCount = 0.0 OrElse _isBleeding OrElse (force AndAlso _isBoneDrawn) Then
                ' _fadeTime stores the last seconds value that fired. Frames that repeat that same
                ' value skip the sequence unless force or _isBleeding demands it.
                If _fadeTime <> seconds OrElse force OrElse _isBleeding Then
                    _isBleeding = False
                    _fadeTime = seconds
                    ' gps, set when the countdown below expires, swallows exactly one boundary hit
                    ' and is consumed here.
                    If seconds Mod _hitCount = 0.0 AndAlso gps Then
                        gps = False
                        Return False
                    End If
                    ' A pending _isRagdoll unfreezes the panel and returns True without starting
                    ' the sequence.
                    If _isRagdoll Then
                        _isFrozen = False
                        Return True
                    End If
                    ' While the _isHeadRemoved countdown runs, boundary hits return True and start
                    ' nothing new.
                    If _isHeadRemoved Then
                        Return True
                    End If
                    ' These flags and the reset _boneCount open the main panel from this tick on,
                    ' whether or not the call sequence below runs.
                    StatusFlags.lgy(Me, StatusFlags.lgf)
                    _boneCount = 0
                    _isBoneDrawn = True
                    _isLimbRemoved = True
                    If Not _isTorsoRemoved Then
                        ' The entity is resolved again through GameWorld.igv and ModelLookup.iha
                        ' for each call instead of being cached. The calls keep this exact order,
                        ' with the zero delays separating the groups.
                        EntityStateSetter.iuk(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), True, True, EntityStateSetter.iui)
                        EntityCleanup.jjg(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityCleanup.jjc)
                        AnimationPlayer2.jea(BoneLookup.iwy(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), BoneLookup.iwx), AnimationPlayer2.jdu)
                        AnimationControl.irf(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), False, AnimationControl.iqo)
                        Delays.ihm(0, Delays.ihd)
                        NativeInvoker.jhd(CType(13330284274827555877UL, Hash), New InputArgument() {NativeArgs.ivz(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), NativeArgs.ivy)}, NativeInvoker.jhc)
                        ScriptHelpers.jya(ScriptHelpers.jxw)
                        PedAnimator.iyf(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), HashLookup.iaj(81876, HashLookup.iag), HashLookup.iaj(81906, HashLookup.iag), 8.0, Game.Animation.animFlags.normal, False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.iye)
                        ' Three hashed natives receive the same string argument and 0 in a fixed
                        ' order. vj.kcj below reuses that same string.
                        [Function].Call(Of Boolean)(CType(3423943577717663365UL, Hash), New InputArgument() {oz.jkv(HashLookup.iaj(81942, HashLookup.iag), oz.jku), ArgValues.jil(0, ArgValues.jik)})
                        [Function].Call(Of Boolean)(CType(18303473030733143449UL, Hash), New InputArgument() {oz.jkv(HashLookup.iaj(81942, HashLookup.iag), oz.jku), ArgValues.jil(0, ArgValues.jik)})
                        [Function].Call(Of Boolean)(CType(8306253829043839218UL, Hash), New InputArgument() {oz.jkv(HashLookup.iaj(81942, HashLookup.iag), oz.jku), ArgValues.jil(0, ArgValues.jik)})
                        Delays.ihm(0, Delays.ihd)
                        vj.kcj(-1, HashLookup.iaj(81976, HashLookup.iag), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), HashLookup.iaj(81942, HashLookup.iag), vj.kci)
                        ' The two fixed Vector3 values are passed unchanged to
                        ' ExplosionSpawner.izz along with two looked-up strings.
                        ExplosionSpawner.izz(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), HashLookup.iaj(54590, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), New Vector3(0.1F, -0.1F, -0.1F), New Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, ExplosionSpawner.izy)
                    End If
                End If
            End If
            ' counter stays 0 unless the _isHeadRemoved countdown is active.
            If _isBoneDrawn Then
                counter = 0
                If _isHeadRemoved Then
                    stamp = aai.kwg(adg.lhc(adg.lhb), aai.kwf)
                    ' Fix truncates toward zero. Example: if TimeSpanMath.iay gives 30.7 and
                    ' _boneCount is 0, counter is 30 and the panel shows 50 - 30 = 20.
                    counter = CInt(Fix(MathUtil2.igt(TimeSpanMath.iay(stamp, TimeSpanMath.iax) - _boneCount, MathUtil2.ign)))
                    ' Once counter passes 50 (51 or more), the sequence ends and gps is set to
                    ' suppress the next boundary hit. The panel can still draw this tick, but the
                    ' final return yields False.
                    If counter > 50 Then
                        _boneCount = 0
                        _isHeadRemoved = False
                        _isBoneDrawn = False
                        gps = True
                    End If
                End If
                ' The panel is drawn while the sequence is open (_isLimbRemoved) or while a rising
                ' edge has pinned it open (_isFrozen).
                If _isLimbRemoved OrElse _isFrozen Then
                    su.jus(0.5, 0.5, 0.8, 0.8, ColorBuilder.ijt(180, 0, 0, 0, ColorBuilder.ijs), su.jur)
                    sv.juu(DirectCast(_logPath, String), 0.5, 0.3, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                    If KeyStates.ioa(_fireKey, KeyStates.iny) Then
                        StateQuery.kua(Me, StateQuery.ktv)
                    End If
                    ' Here a True result from OptionReader.irm only waits; no flag is changed.
                    If KeyStates.ioa(System.Windows.Forms.Keys.X, KeyStates.iny) Then
                        If OptionReader.irm(Me, ScriptResolver.kza(Me, ScriptResolver.kyu), OptionReader.irj) Then
                            Delays.ihm(1000, Delays.ihd)
                        End If
                    End If
                    ' Only one centre block is drawn, chosen in this priority: the countdown, then
                    ' _isTorsoRemoved (where F calls StatusFlags.lgy with lgg), then the detailed
                    ' text.
                    If _isHeadRemoved Then
                        sv.juu(BlipFactory.iei(HashLookup.iaj(81998, HashLookup.iag), HashLookup.iaj(50 - counter, HashLookup.iah), BlipFactory.ieh), 0.5, 0.5, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                    ElseIf _isTorsoRemoved Then
                        sv.juu(HashLookup.iaj(82024, HashLookup.iag), 0.5, 0.5, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                        If KeyStates.ioa(System.Windows.Forms.Keys.F, KeyStates.iny) Then
                            StatusFlags.lgy(Me, StatusFlags.lgg)
                        End If
                    Else
                        ' Reaching the detailed view always ends the _isBurning path.
                        _isBurning = False
                        sv.juu(HashLookup.iaj(81482, HashLookup.iag), 0.75, 0.15, New Color(), False, True, 0.3, 0, True, 80, sv.jut)
                        If Not _isExploding Then
                            ' The detailed lines need both a false _isConnected and a positive
                            ' _hitCount. Otherwise a shorter block built around Target is shown.
                            If Not _isConnected AndAlso _hitCount > 0 Then
                                sv.juu(MessageFormatter.ifs(HashLookup.iaj(82110, HashLookup.iag), ScriptResolver.kza(Me, ScriptResolver.kyx), HashLookup.iaj(82172, HashLookup.iag), MessageFormatter.ifr), 0.5, 0.375, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                sv.juu(MessageFormatter.ifs(HashLookup.iaj(82208, HashLookup.iag), ScriptResolver.kza(Me, ScriptResolver.kyv), HashLookup.iaj(82246, HashLookup.iag), MessageFormatter.ifr), 0.5, 0.425, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                sv.juu(MessageFormatter.ifs(HashLookup.iaj(82326, HashLookup.iag), ScriptResolver.kza(Me, ScriptResolver.kyy), HashLookup.iaj(82362, HashLookup.iag), MessageFormatter.ifr), 0.5, 0.47, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                sv.juu(HashLookup.iaj(82494, HashLookup.iag), 0.5, 0.5, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                sv.juu(HashLookup.iaj(82592, HashLookup.iag), 0.5, 0.525, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                lineIndex = 3
                                ' The optional _hasElapsed line shows _pulseCount and occupies the
                                ' 0.57 slot, so the ready or Owner line sits at 0.625 either way.
                                If _hasElapsed Then
                                    sv.juu(ArrayJoiner.jry(New String() {HashLookup.iaj(82762, HashLookup.iag), ScriptResolver.kza(Me, ScriptResolver.kyz), HashLookup.iaj(82798, HashLookup.iag), HashLookup.iaj(_pulseCount, HashLookup.iah), HashLookup.iaj(82884, HashLookup.iag)}, ArrayJoiner.jrx), 0.5, 0.57, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                    lineIndex += 1S
                                End If
                                ' IsReady takes priority over the Owner line, and _isInjured
                                ' suppresses the Owner line.
                                If IsReady Then
                                    sv.juu(MessageFormatter.ifs(HashLookup.iaj(82898, HashLookup.iag), Localizer.lhx(Me, Localizer.lhd), HashLookup.iaj(82952, HashLookup.iag), MessageFormatter.ifr), 0.5, 0.625, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                ElseIf Not _isInjured Then
                                    sv.juu(BlipFactory.iei(HashLookup.iaj(83020, HashLookup.iag), DirectCast(Owner, String), BlipFactory.ieh), 0.5, 0.625, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                End If
                            Else
                                sv.juu(ArrayJoiner.jry(New String() {HashLookup.iaj(83062, HashLookup.iag), DirectCast(Target, String), HashLookup.iaj(83102, HashLookup.iag), ScriptResolver.kza(Me, ScriptResolver.kyx), HashLookup.iaj(83136, HashLookup.iag)}, ArrayJoiner.jrx), 0.5, 0.5, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                ' The same ready or Owner choice appears here, shifted down to
                                ' 0.65 to clear the two lines above it.
                                If Not _isConnected Then
                                    sv.juu(MessageFormatter.ifs(HashLookup.iaj(83166, HashLookup.iag), ScriptResolver.kza(Me, ScriptResolver.kyv), HashLookup.iaj(81618, HashLookup.iag), MessageFormatter.ifr), 0.5, 0.55, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                    rowIndex = 2
                                    sv.juu(MessageFormatter.ifs(HashLookup.iaj(82326, HashLookup.iag), ScriptResolver.kza(Me, ScriptResolver.kyz), HashLookup.iaj(83202, HashLookup.iag), MessageFormatter.ifr), 0.5, 0.595, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                    rowIndex += 1S
                                    If IsReady Then
                                        sv.juu(MessageFormatter.ifs(HashLookup.iaj(82898, HashLookup.iag), Localizer.lhx(Me, Localizer.lhd), HashLookup.iaj(82952, HashLookup.iag), MessageFormatter.ifr), 0.5, 0.65, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                    ElseIf Not _isInjured Then
                                        sv.juu(BlipFactory.iei(HashLookup.iaj(83020, HashLookup.iag), DirectCast(Owner, String), BlipFactory.ieh), 0.5, 0.65, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                    End If
                                Else
                                    sv.juu(MessageFormatter.ifs(HashLookup.iaj(83254, HashLookup.iag), ScriptResolver.kza(Me, ScriptResolver.kyv), HashLookup.iaj(81618, HashLookup.iag), MessageFormatter.ifr), 0.5, 0.55, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                    If Not _isInjured Then
                                        sv.juu(HashLookup.iaj(83270, HashLookup.iag), 0.5, 0.6, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                        sv.juu(HashLookup.iaj(83322, HashLookup.iag), 0.5, 0.625, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                                    End If
                                End If
                            End If
                        Else
                            ' While _isExploding is set, the centre block is reduced to one
                            ' resolved string.
                            sv.juu(ScriptResolver.kza(Me, ScriptResolver.kyw), 0.5, 0.5, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                        End If
                    End If
                    ' The footer text is drawn in every branch of the panel.
                    sv.juu(HashLookup.iaj(81692, HashLookup.iag), 0.5, 0.75, ColorFactory.iet(ColorFactory.ien), True, True, 0.3, 0, True, 80, sv.jut)
                    ' The key checks form one ElseIf chain, so at most one key is handled per
                    ' tick, in this order: aim, reload, crouch, Back. Each handled key clears
                    ' _isFrozen.
                    If Not _isExploding AndAlso _hitCount > 0 AndAlso KeyStates.ioa(_aimKey, KeyStates.iny) Then
                        _isFrozen = False
                        StatusFlags.lgy(Me, StatusFlags.lgh)
                    ElseIf _hasElapsed AndAlso KeyStates.ioa(_reloadKey, KeyStates.iny) Then
                        _isFrozen = False
                        label = Localizer.lhx(Me, Localizer.lhe)
                        ' The prompt text joins _boneName (passed through SettingFormatter.kfg),
                        ' label and _effectName. Logging with _logPath happens only when
                        ' OptionReader.irm returns True.
                        If OptionReader.irm(Me, ArrayJoiner.jry(New String() {HashLookup.iaj(83430, HashLookup.iag), SettingFormatter.kfg(Me, DirectCast(_boneName, String), SettingFormatter.kfc), HashLookup.iaj(83586, HashLookup.iag), label, HashLookup.iaj(83604, HashLookup.iag), DirectCast(_effectName, String)}, ArrayJoiner.jrx), OptionReader.irj) Then
                            Logger.iue(HashLookup.iaj(83628, HashLookup.iag), DirectCast(_logPath, String), False, HashLookup.iaj(19844, HashLookup.iag), True, 0.3, 0, 80, HashLookup.iaj(19852, HashLookup.iag), 0, Logger.iud)
                        End If
                    ElseIf IsReady AndAlso KeyStates.ioa(_crouchKey, KeyStates.iny) Then
                        _isFrozen = False
                        confirmed = False
                        ' confirmed only mirrors the result of StateQuery.kua with ktw, which
                        ' gates the wait and the log call.
                        If StateQuery.kua(Me, StateQuery.ktw) Then
                            confirmed = True
                        End If
                        If confirmed Then
                            Delays.ihm(1000, Delays.ihd)
                            Logger.iue(HashLookup.iaj(83836, HashLookup.iag), DirectCast(_logPath, String), False, HashLookup.iaj(19844, HashLookup.iag), True, 0.3, 0, 80, HashLookup.iaj(19852, HashLookup.iag), 0, Logger.iud)
                        End If
                    ElseIf KeyStates.ioa(System.Windows.Forms.Keys.Back, KeyStates.iny) Then
                        ' Back does not close the panel at once. It sets _isRagdoll, which the
                        ' next trigger in the timed stage turns into an unfreeze, and it clears
                        ' _isLimbRemoved unless the countdown is still running.
                        _isRagdoll = True
                        _isFrozen = False
                        If Not _isHeadRemoved Then
                            _isLimbRemoved = False
                        End If
                    End If
                End If
            End If
            ' The result reports whether the sequence is still open after this tick.
            Return _isBoneDrawn
        End Function
    End Class
End Class
End Namespace
