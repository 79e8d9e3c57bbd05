' Gives the nested PedContext its per-ped upkeep. It fills Candidates once with a fixed set of
' slot entries, sets their display flags and captions, builds and configures an AttackProfile
' handle whose result is stored back on the context, recreates missing props, and tears down a
' ped's action and control state. It also returns grounded-versus-airborne factors. The methods
' share the context's slot fields, the IsActive, IsActive2 and IsGrounded flags and the
' timestamps, and read their scale values from the outer script.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Friend Sub RefreshComponents()
                ' The whole body runs only while GetMarkerCount reports zero for Candidates, so a
                ' later call that finds markers leaves the lists and flags untouched.
                If GetMarkerCount(Candidates) = 0 Then
                    ' Fourteen entries go into _activeEntries, and this order also becomes their
                    ' order in Candidates. The membership test in both loops below depends on
                    ' exactly this set.
                    _activeEntries.Add(CType(Candidate, StateBase))
                    _activeEntries.Add(CType(_bootSlot, StateBase))
                    _activeEntries.Add(CType(_gloveSlot, StateBase))
                    _activeEntries.Add(CType(_jacketSlot, StateBase))
                    _activeEntries.Add(CType(_shirtSlot, StateBase))
                    _activeEntries.Add(CType(_groundPunchEffect, StateBase))
                    _activeEntries.Add(CType(_vestSlot, StateBase))
                    _activeEntries.Add(CType(_maskSlot, StateBase))
                    _activeEntries.Add(CType(_glassesSlot, StateBase))
                    _activeEntries.Add(CType(_groundEffect, StateBase))
                    _activeEntries.Add(CType(ValveKey, StateBase))
                    _activeEntries.Add(CType(_keyB, StateBase))
                    _activeEntries.Add(CType(_beltSlot, StateBase))
                    _activeEntries.Add(CType(_necklaceSlot, StateBase))

                    ' Active entries are copied first, and ZoneKey and MapKey are appended after
                    ' them without joining _activeEntries. They therefore count as non-active in
                    ' the loops below, as does any other Candidates member that is not in
                    ' _activeEntries.
                    For Each entry As StateBase In _activeEntries
                        Candidates.Add(entry)
                    Next

                    Candidates.Add(CType(ZoneKey, StateBase))
                    Candidates.Add(CType(MapKey, StateBase))

                    ' The CType to ApproachPedTask assumes _glassesSlot holds that runtime type;
                    ' any other reference type makes the cast throw InvalidCastException.
                    CType(_glassesSlot, ApproachPedTask).IsActive = True
                    CType(_shirtSlot, StateBase).IsAttached = False
                    CType(_groundEffect, StateBase).IsAttached = False

                    ' Only Candidates members outside _activeEntries get both text flags cleared
                    ' here; active entries are handled one by one below.
                    For Each entry As StateBase In Candidates
                        If Not _activeEntries.Contains(entry) Then
                            entry.TitleText = False
                            entry.DescriptionText = False
                        End If
                    Next

                    ' TitleText is cleared on eight of the active entries only; the other six keep
                    ' whatever value they already had.
                    CType(_gloveSlot, StateBase).TitleText = False
                    CType(Candidate, StateBase).TitleText = False
                    CType(_bootSlot, StateBase).TitleText = False
                    CType(_keyB, StateBase).TitleText = False
                    CType(_groundPunchEffect, StateBase).TitleText = False
                    CType(_vestSlot, StateBase).TitleText = False
                    CType(_maskSlot, StateBase).TitleText = False
                    CType(_glassesSlot, StateBase).TitleText = False

                    ' DescriptionText is cleared on seven active entries, a different subset from
                    ' the title list. For example, _shirtSlot keeps its title but loses its
                    ' description, while _gloveSlot loses its title but keeps its description.
                    CType(_groundPunchEffect, StateBase).DescriptionText = False
                    CType(_vestSlot, StateBase).DescriptionText = False
                    CType(_shirtSlot, StateBase).DescriptionText = False
                    CType(_groundEffect, StateBase).DescriptionText = False
                    CType(_necklaceSlot, StateBase).DescriptionText = False
                    CType(_beltSlot, StateBase).DescriptionText = False
                    CType(_keyB, StateBase).DescriptionText = False

                    ' Each of the sixteen entries now in Candidates gets its own caption from
                    ' TextTable, looked up by a separate index.
                    FileWriterHelper.Invoke(Candidate, TextTable.GetText(50964, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_bootSlot, TextTable.GetText(51004, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_gloveSlot, TextTable.GetText(51046, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_jacketSlot, TextTable.GetText(51084, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_shirtSlot, TextTable.GetText(51128, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_groundPunchEffect, TextTable.GetText(51194, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_vestSlot, TextTable.GetText(51234, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_maskSlot, TextTable.GetText(51284, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_glassesSlot, TextTable.GetText(51342, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_groundEffect, TextTable.GetText(51410, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(ValveKey, TextTable.GetText(51498, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_keyB, TextTable.GetText(51560, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_beltSlot, TextTable.GetText(51602, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(_necklaceSlot, TextTable.GetText(51650, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(ZoneKey, TextTable.GetText(51696, TextTable.Decoder), FileWriterHelper.SetCaption)
                    FileWriterHelper.Invoke(MapKey, TextTable.GetText(51738, TextTable.Decoder), FileWriterHelper.SetCaption)

                    ' IsHidden is reset only for non-active members, after the captions have been
                    ' set.
                    For Each entry As StateBase In Candidates
                        If Not _activeEntries.Contains(entry) Then
                            entry.IsHidden = False
                        End If
                    Next
                End If
            End Sub

            ''' <summary>
            ''' Replaces Handle on every call with a fresh AttackProfile, so earlier configuration
            ''' on the old handle does not carry over. The steps run as attach to the given profile,
            ''' set order 75, register, set properties, size the group entries, set state, bind
            ''' owner and ini, initialize, and finally read the result.
            ''' </summary>
            Friend Sub ApplyProfile(ByVal profile As Game.Animation.AttackProfile)
                Handle = New Game.Animation.AttackProfile("")
                LinkHelper.Invoke(Handle, profile, LinkHelper.Attach)
                OrderHelper.Invoke(Handle, 75, OrderHelper.SetOrder)
                MessageSender.Invoke(Handle, MessageSender.Register)
                CType(Handle, Game.Animation.AttackProfile).Width = 2.08
                CType(Handle, Game.Animation.AttackProfile).Height = 1.45
                CType(Handle, Game.Animation.AttackProfile).AutoSize = False
                ' ForeColor and BackColor differ only in the first ColorBuilder argument, 225 here
                ' versus 150 below.
                CType(Handle, Game.Animation.AttackProfile).ForeColor = ColorBuilder.Invoke(225, 255, 255, 255, ColorBuilder.ijs)
                CType(Handle, Game.Animation.AttackProfile).Enabled = False
                CType(Handle, Game.Animation.AttackProfile).Opacity = 1.0
                ' Both textures come from BlipFactory with a freshly computed hash and a TextTable
                ' string, one call for each texture.
                CType(Handle, Game.Animation.AttackProfile).PrimaryTexture = BlipFactory.Invoke(HashBuilder.Invoke(HashBuilder.Compute), TextTable.GetText(51778, TextTable.Decoder), BlipFactory.CreateSlot)
                CType(Handle, Game.Animation.AttackProfile).Scale = 0.7
                CType(Handle, Game.Animation.AttackProfile).BackColor = ColorBuilder.Invoke(150, 255, 255, 255, ColorBuilder.ijs)
                CType(Handle, Game.Animation.AttackProfile).SecondaryTexture = BlipFactory.Invoke(HashBuilder.Invoke(HashBuilder.Compute), TextTable.GetText(51830, TextTable.Decoder), BlipFactory.CreateSlot)

                ' Every entry in every group gets the same size and position. If there are no
                ' groups or entries, nothing changes.
                For Each group As Game.Animation.AttackProfile.AttackGroup In CType(Handle, Game.Animation.AttackProfile).Groups
                    For Each entry As Game.Animation.AttackProfile.AttackEntry In group.Entries
                        entry.Size = New GTA.Math.Vector2(0.30807027F, 0.29788712F)
                        entry.Position = New GTA.Math.Vector2(0.4997F, 0.523F)
                    Next
                Next

                CType(Handle, Game.Animation.AttackProfile).State = PedBehaviorScript.StateHandle19
                ' The owner is bound to Nothing before the ini binding. The ini comes from
                ' _followTarget cast to ModEntry, with its Config cast to IniFile, so both casts
                ' must match the runtime types.
                BindingHelper.Invoke(Handle, Nothing, BindingHelper.AssignOwner)
                BindingHelper.Invoke(Handle, CType(CType(_followTarget, Menu2.ModManager.ModEntry).Config, IniStorage.IniFile), BindingHelper.AssignIni)
                ' Initialization follows all property and binding assignments, and the result read
                ' afterwards is written back onto this context.
                ControlUtil.Invoke(Handle, ControlUtil.Initialize)
                ValueWriter.Invoke(Me, ResultReader.Invoke(Handle, ResultReader.Read).Result, ValueWriter.Setter)
            End Sub

            ''' <summary>
            ''' Checks both props independently, so a missing first prop does not skip the check on
            ''' the second. Each missing prop is recreated from SelectedModel at a position from
            ''' Geometry with 15.0, 15.0 and True. The function returns True only when neither prop
            ''' had to be recreated; a call that recreated one returns False.
            ''' </summary>
            Friend Function HasValidEntities() As Boolean
                Dim recreated As Boolean = False
                If Not EntityChecker.Invoke(CType(_primaryEntity, GTA.Entity), EntityChecker.ExistsCheck) Then
                    recreated = True
                    _primaryEntity = PropFactory.Invoke(PedBehaviorScript.SelectedModel, Geometry.Invoke(15.0, 15.0, True, Geometry.RandomOffset), False, False, PropFactory.Create)
                End If
                If Not EntityChecker.Invoke(CType(_probeEntity, GTA.Entity), EntityChecker.ExistsCheck) Then
                    recreated = True
                    _probeEntity = PropFactory.Invoke(PedBehaviorScript.SelectedModel, Geometry.Invoke(15.0, 15.0, True, Geometry.RandomOffset), False, False, PropFactory.Create)
                End If
                Return Not recreated
            End Function

            ''' <summary>
            ''' Returns 0.25 while IsActive2 is set and 1.0 otherwise, so an active state quarters
            ''' whatever the caller multiplies.
            ''' </summary>
            Friend Function GetDamageMultiplier() As Double
                If IsActive2 Then
                    Return 0.25
                End If
                Return 1.0
            End Function

            Friend Sub OnIdle()
            End Sub

            ''' <summary>
            ''' The action stop, control release and Data disposal run before the target check. They
            ''' therefore happen even when Target no longer exists, and only the ped-specific steps
            ''' are skipped then.
            ''' </summary>
            Public Sub remove(ByVal pDeleteWeapons As Boolean)
                If IsActive2 Then
                    ActionInvoker.Invoke(Me, False, False, ActionInvoker.StopAction)
                End If
                ControlUtil.Invoke(Me, ControlUtil.Release)
                ControlUtil.Invoke(Data, ControlUtil.Dispose)

                If Not EntityChecker.Invoke(CType(Target, GTA.Entity), EntityChecker.ExistsCheck) Then
                    Return
                End If

                If IsActive Then
                    ' The primary action always fires with 100 while IsActive is set. The
                    ' secondary fires only if the active check passes and health exceeds 100:
                    ' health 150 gives both, while health 100 gives only the primary.
                    HotkeyBinder.Invoke(Target, 100, HotkeyBinder.PrimaryAction)
                    If ActionCheck.Invoke(Target, ActionCheck.CheckActive) AndAlso EntityKeys.Invoke(Target, EntityKeys.GetHealth) > 100 Then
                        HotkeyBinder.Invoke(Target, 100, HotkeyBinder.SecondaryAction)
                    End If
                End If

                ' After the tasks are cleared and animation is re-enabled, a ragdoll with the 1000
                ' and 1000 arguments starts only when the done check reports true.
                TaskHelper.Invoke(CType(Target, GTA.Entity), False, False, False, False, False, False, False, False, TaskHelper.Clear)
                AnimationControl.Invoke(Target, True, AnimationControl.SetEnabledSlot)

                If ActionCheck.Invoke(Target, ActionCheck.CheckDone) Then
                    PedRagdoll.Invoke(CType(Target, GTA.Ped), 1000, 1000, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.StartSlot)
                End If
            End Sub

            ''' <summary>
            ''' Resets _lastCheckTime once at least 1000 ms have passed since it was last set: 999.9
            ''' ms leaves it alone, while 1000 ms resets it. The clock is read a second time for the
            ''' new stamp rather than reusing current.
            ''' </summary>
            Private Sub UpdateTimer(ByVal interval As Integer)
                Dim current As Date = ClockHelper.Invoke(ClockHelper.NowTarget)
                Dim elapsed As TimeSpan = TimeMath.Invoke(current, _lastCheckTime, TimeMath.SubtractCall)
                If Not (TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) < 1000.0) Then
                    _lastCheckTime = ClockHelper.Invoke(ClockHelper.NowTarget)
                End If
            End Sub

            ''' <summary>
            ''' Returns False unless IsActive is set and Target passes the active check. _isReady
            ''' then forces True. Otherwise the function is True only within 200 ms of _startTime,
            ''' so 150 ms gives True and 250 ms gives False.
            ''' </summary>
            Friend Function IsRecentlyStarted() As Boolean
                If Not IsActive OrElse Not ActionCheck.Invoke(Target, ActionCheck.CheckActive) Then
                    Return False
                End If
                If _isReady Then
                    Return True
                End If
                Dim current As Date = ClockHelper.Invoke(ClockHelper.NowTarget)
                Dim elapsed As TimeSpan = TimeMath.Invoke(current, _startTime, TimeMath.SubtractCall)
                Return TimeSpanMath.Invoke(elapsed, TimeSpanMath.TotalMillisecondsSlot) < 200.0
            End Function

            ''' <summary>
            ''' GetBaseRadius, GetScale and GetHeightOffset share one pattern. When IsGrounded is
            ''' set, a base of 5.0, 3.0 or 5.0 is multiplied by a getter-specific scale and
            ''' GravityScale. Otherwise a base of 1.0 is multiplied by another scale and BrakeScale.
            ''' With AccelScale 2.0 and GravityScale 1.0, a grounded radius is 10.0.
            ''' </summary>
            Friend Function GetBaseRadius() As Double
                If IsGrounded Then
                    Return 5.0 * PedBehaviorScript.AccelScale * PedBehaviorScript.GravityScale
                End If
                Return 1.0 * PedBehaviorScript.LiftScale * PedBehaviorScript.BrakeScale
            End Function

            ''' <summary>
            ''' With DecelScale 1.0 and GravityScale 0.5, the grounded result is 3.0 × 1.0 × 0.5 =
            ''' 1.5. Airborne, it equals DownforceScale × BrakeScale.
            ''' </summary>
            Friend Function GetScale() As Double
                If IsGrounded Then
                    Return 3.0 * PedBehaviorScript.DecelScale * PedBehaviorScript.GravityScale
                End If
                Return 1.0 * PedBehaviorScript.DownforceScale * PedBehaviorScript.BrakeScale
            End Function

            ''' <summary>
            ''' Grounded, the result is 5.0 × SpeedScale × GravityScale. Airborne, it is DragScale ×
            ''' BrakeScale, so with both at 1.0 the offset drops from 5.0 to 1.0.
            ''' </summary>
            Friend Function GetHeightOffset() As Double
                If IsGrounded Then
                    Return 5.0 * PedBehaviorScript.SpeedScale * PedBehaviorScript.GravityScale
                End If
                Return 1.0 * PedBehaviorScript.DragScale * PedBehaviorScript.BrakeScale
            End Function

        End Class

    End Class
End Namespace
