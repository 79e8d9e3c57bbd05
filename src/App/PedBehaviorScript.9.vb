' Runs one tick of the script's update loop. Guard checks can end the tick early. Otherwise the
' tick reconciles selection, vehicle and waypoint flags and applies a forced flight state to the
' active entry. It then walks several collections back to front, dropping any entry whose update
' throws, and finally drives handles, overlays and tracker blips. State such as IsLoadRequested,
' IsGroupLocked, IsWeaponDrawn and ScanCounter persists between ticks, so edge-triggered actions
' fire once per transition instead of on every tick.
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports GTA
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    ''' <summary>
    ''' NoInlining keeps this handler as its own method frame, so the JIT never folds it into a
    ''' caller.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub OnTick(sender As Object, e As EventArgs)
        ' Failing this check ends the tick at once, so none of the later stages run, including the
        ' ScanCounter advance at the bottom.
        If Not ObjectChecks.Run(Me, ObjectChecks.Target01) Then
            Return
        End If
        ScriptCalls.Run(Me, ScriptCalls.Target01)
        ScriptCalls.Run(Me, ScriptCalls.Target02)
        ScriptCalls.Run(Me, ScriptCalls.Target03)
        ' The three calls above always run, but everything after them runs only on ticks where
        ' IsSelectionDirty is false.
        If IsSelectionDirty Then
            Return
        End If

        ' IsScanning is read here before it is refreshed further down, so this picks the keyboard
        ' or controller control using last tick's scan result. The message goes to SpawnHandle
        ' when StateHandle02 passes and either that control is None or StateHandle03 passes its
        ' own check.
        If ObjectChecks.Run(StateHandle02, ObjectChecks.Target02) AndAlso
            ((Not IsScanning AndAlso StateHandle03.KeyboardControl = PedAnimations.controls.None) OrElse
             (IsScanning AndAlso StateHandle03.ControllerControl = PedAnimations.controllerControls.None) OrElse
             ObjectChecks.Run(StateHandle03, ObjectChecks.Target03)) Then
            MessageSender.Run(SpawnHandle, MessageSender.Target04)
        End If
        ' The flowers and robber checks are independent, so both recordings can happen on the same
        ' tick.
        If ObjectChecks.Run(StateHandle05, ObjectChecks.Target02) Then
            SpawnHandle.RecordPeds(InteractionModes.TpedInteractMode.flowers)
        End If
        If ObjectChecks.Run(StateHandle04, ObjectChecks.Target02) Then
            SpawnHandle.RecordPeds(InteractionModes.TpedInteractMode.robber)
        End If
        If ObjectChecks.Run(StateHandle06, ObjectChecks.Target02) Then
            EntityMarker.Run(SpawnHandle, EntityMarker.Target01)
        End If
        ScriptCalls.Run(SpawnHandle, ScriptCalls.Target04)
        ScriptCalls.Run(Me, ScriptCalls.Target05)

        ' IsLoadRequested stays set while MenuHandle2 passes Target04. On the first tick it stops
        ' passing, the flag clears and the follow-up below runs exactly once.
        If ObjectChecks.Run(MenuHandle2, ObjectChecks.Target04) Then
            IsLoadRequested = True
        ElseIf IsLoadRequested Then
            IsLoadRequested = False
            If ActiveEntry IsNot Nothing Then
                MessageSender.Run(HandleResolver.Run(ActiveEntry.ban, HandleResolver.Target01), MessageSender.Target01)
                ' The resolved handle for the active entry gets its CreatedAt stamped from the
                ' clock after the message is sent.
                HandleResolver.Run(ActiveEntry.ban, HandleResolver.Target01).CreatedAt = ClockHelper.Run(ClockHelper.Target01)
            End If
            If ArchiveHandle IsNot Nothing Then
                ScriptCalls.Run(ArchiveHandle, ScriptCalls.Target06)
            End If
        End If

        ' Vehicle mode is dropped only when DefaultEvent, the active entry's resolved handle,
        ' SaveHandle and LoadHandle are all not multi-selected, the ped is not locked and
        ' MenuHandle2 fails Target04. DefaultEvent, SaveHandle and LoadHandle are dereferenced
        ' without null checks, so they must be set whenever IsVehicleMode is true.
        If IsVehicleMode AndAlso Not DefaultEvent.IsMultiSelect AndAlso
            (ActiveEntry Is Nothing OrElse Not HandleResolver.Run(ActiveEntry.ban, HandleResolver.Target01).IsMultiSelect) AndAlso
            Not IsPedLocked AndAlso Not SaveHandle.IsMultiSelect AndAlso Not LoadHandle.IsMultiSelect AndAlso
            Not ObjectChecks.Run(MenuHandle2, ObjectChecks.Target04) Then
            IsVehicleMode = False
            If ActiveEntry IsNot Nothing Then
                ' Same release sequence as the waypoint case below: run Target03 on the entry,
                ' message its Target, then clear ActiveEntry.
                AnimationControl.Run(ActiveEntry, True, AnimationControl.Target03)
                MessageSender.Run(ActiveEntry.Target, MessageSender.Target02)
                ActiveEntry = Nothing
            End If
        End If

        If ActiveEntry IsNot Nothing Then
            ' While the active entry's resolved handle is multi-selected, IsWaypointSet is held
            ' true. Once it and every other selection is cleared, the entry is released once.
            If HandleResolver.Run(ActiveEntry.ban, HandleResolver.Target01).IsMultiSelect Then
                IsWaypointSet = True
            ElseIf IsWaypointSet AndAlso Not DefaultEvent.IsMultiSelect AndAlso
                (ActiveEntry Is Nothing OrElse Not HandleResolver.Run(ActiveEntry.ban, HandleResolver.Target01).IsMultiSelect) AndAlso
                Not IsPedLocked AndAlso Not SaveHandle.IsMultiSelect AndAlso Not LoadHandle.IsMultiSelect AndAlso
                Not ObjectChecks.Run(MenuHandle2, ObjectChecks.Target04) Then
                IsWaypointSet = False
                AnimationControl.Run(ActiveEntry, True, AnimationControl.Target03)
                MessageSender.Run(ActiveEntry.Target, MessageSender.Target02)
                ActiveEntry = Nothing
            End If
        End If

        ' ActiveEntry is re-checked because either block above may have cleared it this tick.
        If ActiveEntry IsNot Nothing Then
            ' The caption is compared against four table strings in order and the first match
            ' wins. A caption matching none of them resets ForcedState to none.
            If RecordLookup.Run(HandleResolver.Run(ActiveEntry.ban, HandleResolver.Target01), RecordLookup.Target01).Caption = TextTable.Run(18834, TextTable.Target01) Then
                ActiveEntry.ForcedState = PedContext.TForcedFlightState.hyper
            ElseIf RecordLookup.Run(HandleResolver.Run(ActiveEntry.ban, HandleResolver.Target01), RecordLookup.Target01).Caption = TextTable.Run(18484, TextTable.Target01) Then
                ActiveEntry.ForcedState = PedContext.TForcedFlightState.fast
                ' Only the fast state also issues an entity action, passing New Vector3(), which
                ' is the zero vector.
                EntityActions.Run(ActiveEntry.Target, New Vector3(), EntityActions.Target01)
            ElseIf RecordLookup.Run(HandleResolver.Run(ActiveEntry.ban, HandleResolver.Target01), RecordLookup.Target01).Caption = TextTable.Run(18228, TextTable.Target01) Then
                ActiveEntry.ForcedState = PedContext.TForcedFlightState.slow
            ElseIf RecordLookup.Run(HandleResolver.Run(ActiveEntry.ban, HandleResolver.Target01), RecordLookup.Target01).Caption = TextTable.Run(17916, TextTable.Target01) Then
                ActiveEntry.ForcedState = PedContext.TForcedFlightState.idle
            Else
                ActiveEntry.ForcedState = PedContext.TForcedFlightState.none
            End If
            AnimationControl.Run(ActiveEntry.Target, True, AnimationControl.Target04)
            ScriptCalls.Run(ActiveEntry, ScriptCalls.Target07)
            ' Target02 marking applies only to a paused entry that is not IsActive2.
            If Not ActiveEntry.IsActive2 AndAlso ActiveEntry.IsPaused Then
                EntityMarker.Run(ActiveEntry, EntityMarker.Target02)
            End If
        End If

        ' Iterating from the last index down means RemoveAt never shifts an entry that has not
        ' been visited yet. With three members, removing index 2 still leaves indexes 1 and 0 to
        ' visit. A failing member gets Target09 before it is removed.
        For memberIndex As Integer = CountConvoyMembers(ConvoyMembers) - 1 To 0 Step -1
            Try
                ScriptCalls.Run(ConvoyMembers(memberIndex), ScriptCalls.Target08)
            Catch
                ScriptCalls.Run(ConvoyMembers(memberIndex), ScriptCalls.Target09)
                ConvoyMembers.RemoveAt(memberIndex)
            End Try
        Next

        ' Group slots, item changes and route waypoints follow the same back-to-front pattern. A
        ' throwing entry is removed through its helper with no cleanup call.
        For slotIndex As Integer = CountGroupSlots(GroupSlots) - 1 To 0 Step -1
            Try
                ScriptCalls.Run(GroupSlots(slotIndex), ScriptCalls.Target10)
            Catch ex As Exception
                RemoveGroupSlot(GroupSlots, slotIndex)
            End Try
        Next

        For changeIndex As Integer = CountItemChanges(ItemChanges) - 1 To 0 Step -1
            Try
                ScriptCalls.Run(ItemChanges(changeIndex), ScriptCalls.Target11)
            Catch ex As Exception
                RemoveItemChange(ItemChanges, changeIndex)
            End Try
        Next

        For waypointIndex As Integer = CountRouteWaypoints(RouteWaypoints) - 1 To 0 Step -1
            Try
                ScriptCalls.Run(RouteWaypoints(waypointIndex), ScriptCalls.Target12)
            Catch ex As Exception
                RemoveRouteWaypoint(RouteWaypoints, waypointIndex)
            End Try
        Next

        ' SavedTargets uses its Count directly rather than a count helper. A failing target
        ' receives Target14 before removal.
        For targetIndex As Integer = SavedTargets.Count - 1 To 0 Step -1
            Try
                ScriptCalls.Run(SavedTargets(targetIndex), ScriptCalls.Target13)
            Catch ex As Exception
                ScriptCalls.Run(SavedTargets(targetIndex), ScriptCalls.Target14)
                RemoveSavedTarget(SavedTargets, targetIndex)
            End Try
        Next

        ' A bare Catch drops the failing action with no cleanup call.
        For actionIndex As Integer = CountPedActions(PedActions) - 1 To 0 Step -1
            Try
                ScriptCalls.Run(PedActions(actionIndex), ScriptCalls.Target15)
            Catch
                PedActions.RemoveAt(actionIndex)
            End Try
        Next

        ScriptCalls.Run(Me, ScriptCalls.Target16)
        ScriptCalls.Run(Me, ScriptCalls.Target17)
        ScriptCalls.Run(ActiveModelHandle, ScriptCalls.Target18)
        ' HotkeyBinder receives the raw interval, while PollIntervalMs stores the value derived by
        ' HandleRelease. CShort throws OverflowException if that value falls outside -32768 to
        ' 32767.
        Dim interval As Integer = EntityKeys.Run(Me, EntityKeys.Target01)
        Dim newInterval As Integer = HandleRelease.Run(interval, HandleRelease.Target01)
        HotkeyBinder.Run(Me, interval, HotkeyBinder.Target01)
        PollIntervalMs = CShort(newInterval)
        AnimationControl.Run(OverlayHandle2, ObjectChecks.Run(Me, ObjectChecks.Target05), AnimationControl.Target05)
        ScriptCalls.Run(CachedModelRef, ScriptCalls.Target19)

        ' IsScanning is refreshed here and stays in effect until the next tick's check at the top.
        IsScanning = ModelLoader.Run(ModelLoader.Target01)
        If IsScanning Then
            ' Keys.Return is sent only when Target02 fails and Target03 passes. If both pass, only
            ' the message is sent.
            If ModelLoader.Run(ModelLoader.Target02) Then
                MessageSender.Run(Me, MessageSender.Target03)
            ElseIf ModelLoader.Run(ModelLoader.Target03) Then
                KeySender.Run(Me, Keys.Return, KeySender.Target01)
            End If
        End If

        AnimationPlayer2.Run(MenuHandle, AnimationPlayer2.Target01)
        AnimationPlayer2.Run(SaveHandle, AnimationPlayer2.Target01)
        AnimationPlayer2.Run(LoadHandle, AnimationPlayer2.Target01)
        AnimationPlayer2.Run(HandleResolver.Run(SessionHandle, HandleResolver.Target01), AnimationPlayer2.Target01)

        ' IsGroupLocked tracks whether OverlayHandle passes Target06. While it passes,
        ' ArchiveHandle gets its LastUpdate stamped whenever the chance value is under 200.0. On
        ' the first tick it stops passing, the Target03 marker runs once.
        If OverlayHandle IsNot Nothing Then
            AnimationPlayer2.Run(OverlayHandle, AnimationPlayer2.Target02)
            If ObjectChecks.Run(OverlayHandle, ObjectChecks.Target06) Then
                IsGroupLocked = True
                If ArchiveHandle IsNot Nothing AndAlso Chance.Run(OverlayHandle, Chance.Target01) < 200.0 Then
                    If ActionCheck.Run(ArchiveHandle, ActionCheck.Target01) Then
                        EntityMarker.Run(ArchiveHandle, EntityMarker.Target03)
                    End If
                    ArchiveHandle.LastUpdate = ClockHelper.Run(ClockHelper.Target01)
                End If
            ElseIf IsGroupLocked Then
                IsGroupLocked = False
                If ArchiveHandle IsNot Nothing Then
                    EntityMarker.Run(ArchiveHandle, EntityMarker.Target03)
                End If
            End If
        End If

        If MenuHandle2 IsNot Nothing Then
            AnimationPlayer2.Run(MenuHandle2, AnimationPlayer2.Target03)
        End If
        ' DefaultEvent and InputHandle are advanced only while a confirmation is awaited, and each
        ' only if it is set.
        If IsAwaitingConfirm Then
            If DefaultEvent IsNot Nothing Then
                AnimationPlayer2.Run(DefaultEvent, AnimationPlayer2.Target01)
            End If
            If InputHandle IsNot Nothing Then
                AnimationPlayer2.Run(InputHandle, AnimationPlayer2.Target01)
            End If
        End If

        ' The visibility flag is written before the return test below, so it updates even on ticks
        ' that stop here.
        OverlayHandleA.IsVisibleBody = ActionCheck.Run(Me, ActionCheck.Target02)
        ' The rest of the tick runs only when IsDisabled is true and the query on OverlayHandleA
        ' returns false. Returning here also skips the ScanCounter advance, so the counter holds
        ' still on those ticks.
        If Not IsDisabled OrElse StateQuery.Run(OverlayHandleA, False, False, False, StateQuery.Target01) Then
            Return
        End If
        ' This query's result is ignored; only the call itself matters.
        StateQuery.Run(OverlayHandleB, False, False, False, StateQuery.Target01)

        ' ScanCounter grows by PollIntervalMs and wraps, so Mod 100 = 0 hits depend on the step.
        ' With a step of 50, the counter runs 0, 50, 100 and so on, matching every second tick
        ' until the wrap.
        If ScanCounter Mod 100 = 0 AndAlso IsTargetLocked AndAlso CountItems(ArchivedItems) > 0 Then
            AnimationPlayer2.Run(Me, AnimationPlayer2.Target04)
        End If

        ' A failure in either stage is shown as a help message and as a notification built from
        ' table text plus the exception text. The tick then carries on instead of propagating the
        ' error.
        Try
            AnimationPlayer2.Run(Me, AnimationPlayer2.Target05)
        Catch ex As Exception
            HelpMessages.Run(TextFormatter.Run(ListFormatter.Run(TextTable.Run(20774, TextTable.Target01), ErrorText.Run(ex, ErrorText.Target01), ListFormatter.Target01), TextFormatter.Target01),
                             3000, False, HelpMessages.Target01)
            Notifications.Run(TextFormatter.Run(ListFormatter.Run(TextTable.Run(20774, TextTable.Target01), ErrorText.Run(ex, ErrorText.Target01), ListFormatter.Target01), TextFormatter.Target01),
                              True, True, True, "", 0, Notifications.Target02)
        End Try

        Try
            AnimationPlayer2.Run(Me, AnimationPlayer2.Target06)
        Catch ex As Exception
            HelpMessages.Run(TextFormatter.Run(ListFormatter.Run(TextTable.Run(20840, TextTable.Target01), ErrorText.Run(ex, ErrorText.Target01), ListFormatter.Target01), TextFormatter.Target01),
                             3000, False, HelpMessages.Target01)
            Notifications.Run(TextFormatter.Run(ListFormatter.Run(TextTable.Run(20840, TextTable.Target01), ErrorText.Run(ex, ErrorText.Target01), ListFormatter.Target01), TextFormatter.Target01),
                              True, True, True, "", 0, Notifications.Target02)
        End Try

        ' A failing archived item is reported with a label built by BlipFactory and then removed.
        ' Walking back to front keeps the remaining indexes valid.
        For archiveIndex As Integer = CountItems(ArchivedItems) - 1 To 0 Step -1
            Try
                ScriptCalls.Run(ArchivedItems(archiveIndex), ScriptCalls.Target07)
            Catch ex As Exception
                Notifications.Run(TextFormatter.Run(ListFormatter.Run(BlipFactory.Run(LookupHashOne, TextTable.Run(20896, TextTable.Target01), BlipFactory.Target01), ErrorText.Run(ex, ErrorText.Target01), ListFormatter.Target01), TextFormatter.Target01),
                                  True, True, True, "", 0, Notifications.Target01)
                RemoveArchivedItem(ArchivedItems, archiveIndex)
            End Try
        Next

        ' The weapon state is sampled once and compared with last tick's IsWeaponDrawn. The
        ' follow-up calls below run only on the drawn-to-not-drawn transition.
        Dim weaponDrawn As Boolean = ActionCheck.Run(ModelLookup.Run(GameWorld.Run(GameWorld.Target01), ModelLookup.Target01), ActionCheck.Target03)
        If IsWeaponDrawn AndAlso Not weaponDrawn Then
            If ArchiveHandle IsNot Nothing Then
                NotifyPublisher.Run(Me, Nothing, NotifyPublisher.Target01)
            End If
            If IsReloading Then
                AnimationControl.Run(Me, True, AnimationControl.Target01)
            End If
            If IsAiming Then
                AnimationControl.Run(Me, True, AnimationControl.Target02)
            End If
        End If
        ' Stored unconditionally so the next tick compares against this tick's sample.
        IsWeaponDrawn = weaponDrawn

        ' GroupHandle is rebuilt each tick. Because the loop runs from the end, a dead tracker at
        ' a lower index overwrites a higher one, so the lowest-index dead tracker's target is the
        ' one kept.
        GroupHandle = Nothing
        For trackerIndex As Integer = CountTrackers(PropTrackers) - 1 To 0 Step -1
            Try
                AnimationPlayer2.Run(PropTrackers(trackerIndex), AnimationPlayer2.Target07)
                If PropTrackers(trackerIndex).IsDead Then
                    GroupHandle = PropTrackers(trackerIndex).Context.Target
                End If
                ' IsBlipPending is cleared before the blip is created, so creation is attempted at
                ' most once per pending request, even if BlipCreator throws.
                If Not PropTrackers(trackerIndex).Context.IsBlipSuppressed AndAlso PropTrackers(trackerIndex).Context.IsBlipPending Then
                    PropTrackers(trackerIndex).Context.IsBlipPending = False
                    PropTrackers(trackerIndex).Anchor = BlipCreator.Run(PropTrackers(trackerIndex).Context.Target, BlipCreator.Target01)
                    ' Primary, secondary and other markers share the same sprite value and the
                    ' same 0.75F call. They differ only in colour (red, yellow, blue) and in the
                    ' table text used for the label.
                    If PropTrackers(trackerIndex).Context.IsPrimaryMarker Then
                        BlipSpriteSetter.Run(PropTrackers(trackerIndex).Anchor, CType(293, BlipSprite), BlipSpriteSetter.Target01)
                        BlipColorSetter.Run(PropTrackers(trackerIndex).Anchor, BlipColor.Red, BlipColorSetter.Target01)
                        FileWriterHelper.Run(PropTrackers(trackerIndex).Anchor, MessageFormatter.Run(TextTable.Run(20966, TextTable.Target01), DisplayLabel, TextTable.Run(20984, TextTable.Target01), MessageFormatter.Target01), FileWriterHelper.Target01)
                    ElseIf PropTrackers(trackerIndex).Context.IsSecondaryMarker Then
                        BlipSpriteSetter.Run(PropTrackers(trackerIndex).Anchor, CType(293, BlipSprite), BlipSpriteSetter.Target01)
                        BlipColorSetter.Run(PropTrackers(trackerIndex).Anchor, BlipColor.Yellow, BlipColorSetter.Target01)
                        FileWriterHelper.Run(PropTrackers(trackerIndex).Anchor, MessageFormatter.Run(TextTable.Run(20990, TextTable.Target01), DisplayLabel, TextTable.Run(20984, TextTable.Target01), MessageFormatter.Target01), FileWriterHelper.Target01)
                    Else
                        BlipSpriteSetter.Run(PropTrackers(trackerIndex).Anchor, CType(293, BlipSprite), BlipSpriteSetter.Target01)
                        BlipColorSetter.Run(PropTrackers(trackerIndex).Anchor, BlipColor.Blue, BlipColorSetter.Target01)
                        FileWriterHelper.Run(PropTrackers(trackerIndex).Anchor, MessageFormatter.Run(TextTable.Run(21010, TextTable.Target01), DisplayLabel, TextTable.Run(20984, TextTable.Target01), MessageFormatter.Target01), FileWriterHelper.Target01)
                    End If
                    CameraControl.Run(PropTrackers(trackerIndex).Anchor, 0.75F, CameraControl.Target01)
                End If
            Catch ex As Exception
                Try
                    ' An exception whose converted text matches the table entry removes the
                    ' tracker silently. Any other failure is reported and marks the tracker's
                    ' context with Target03, leaving the tracker in the list.
                    If Converter.Run(ex, Converter.Target01) = TextTable.Run(21026, TextTable.Target01) Then
                        PropTrackers.RemoveAt(trackerIndex)
                    Else
                        Notifications.Run(TextFormatter.Run(ListFormatter.Run(TextTable.Run(21038, TextTable.Target01), ErrorText.Run(ex, ErrorText.Target01), ListFormatter.Target01), TextFormatter.Target01),
                                          True, True, True, "", 0, Notifications.Target02)
                        EntityMarker.Run(PropTrackers(trackerIndex).Context, EntityMarker.Target03)
                    End If
                Catch innerEx As Exception
                    ' A failure while handling the first exception is reported separately and does
                    ' not stop the loop.
                    Notifications.Run(TextFormatter.Run(ListFormatter.Run(TextTable.Run(21088, TextTable.Target01), ErrorText.Run(innerEx, ErrorText.Target01), ListFormatter.Target01), TextFormatter.Target01),
                                      True, True, True, "", 0, Notifications.Target02)
                End Try
            End Try
        Next

        AnimationPlayer2.Run(Me, AnimationPlayer2.Target08)
        ListCalls.Run(TrackedRecords, ListCalls.Target01)
        AnimationPlayer2.Run(SharedBuffer, AnimationPlayer2.Target09)
        ' ScanCounter wraps to 0 only once it exceeds 1000. At 990 with a step of 20, it reaches
        ' 1010 and resets, while exactly 1000 is kept for one more tick.
        ScanCounter += PollIntervalMs
        If ScanCounter > 1000 Then
            ScanCounter = 0
        End If
    End Sub

End Class
End Namespace
