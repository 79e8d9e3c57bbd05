' Handles carry and grab actions for tracked peds: releasing or pruning grabbed entries, gating
' retries by time, steering a carried vehicle, and writing menu choices into a ped's stored
' settings. ReleaseAllGrabbed and PruneGrabbedEntries split PropTrackers by the IsArmed2 flag, so
' calling both covers every tracker. ApplyGrabAnimation and ApplyCarryMode follow one pattern: map
' the current menu caption to an enum value, refresh and activate the ped's marker, mirror the
' value as text, then reset ArchiveHandle's marker when it refers to the same mod file.
' UpdateCarryState keeps RetryDelay and IsRetryLocked between calls, so it expects to run
' repeatedly.
Imports GTA
Imports GTA.Native
Imports Grabbing
Imports Menu2

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        ''' <summary>
        ''' Clears the ped lock and, when notify is set, sends messages for the script and for
        ''' ActiveEntry's resolved entity. ActiveEntry must hold a PedContext whenever notify is
        ''' true, or the casts fail.
        ''' </summary>
        Friend Sub ResetCarry(ByVal notify As Boolean)
            IsPedLocked = False
            If notify Then
                MessageSender.Send(Me, MessageSender.ScriptTarget)
                MessageSender.Send(HandleResolver.Resolve(DirectCast(ActiveEntry, PedContext).ban, HandleResolver.DefaultTarget), MessageSender.EntityTarget)
                ' The same entity resolved for the message above gets the current time as its
                ' LastUpdated stamp.
                HandleResolver.Resolve(DirectCast(ActiveEntry, PedContext).ban, HandleResolver.DefaultTarget).LastUpdated = ClockHelper.GetNow(ClockHelper.NowTarget)
                ' ArchiveHandle is reset only when it is present and its mod entry has the same
                ' FilePath as the active entry's, so an unrelated archive is left alone.
                If ArchiveHandle IsNot Nothing AndAlso DirectCast(DirectCast(DirectCast(ArchiveHandle, PedContext)._followTarget, ModManager.ModEntry).FilePath, String) = DirectCast(DirectCast(DirectCast(ActiveEntry, PedContext)._followTarget, ModManager.ModEntry).FilePath, String) Then
                    EntityMarker.Update(DirectCast(ArchiveHandle, PedContext).Config, EntityMarker.ResetTarget)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Releases every tracker whose ped is not armed (IsArmed2 False). Armed ones are left for
        ''' PruneGrabbedEntries.
        ''' </summary>
        Friend Sub ReleaseAllGrabbed(ByVal force As Boolean)
            Try
                Dim lastIndex As Integer = PropTrackers.Count - 1
                ' Walks backwards so that removing the current index never shifts trackers that
                ' have not been visited yet.
                For index As Integer = lastIndex To 0 Step -1
                    If Not DirectCast(PropTrackers(index).Context, PedContext).IsArmed2 Then
                        ' Each tracker has its own Try. A failure in one skips it and keeps the
                        ' loop going. Removal is the last step, so a tracker that throws earlier
                        ' stays in the list.
                        Try
                            ' Puts the ped into ragdoll with both durations at 1000 and the
                            ' ragdoll type value passed as given, before any animation is applied.
                            PedRagdoll.Apply(DirectCast(DirectCast(PropTrackers(index).Context, PedContext).Target, Ped), 1000, 1000, CType(-666, PedAnimations.TRagdollType), True, True, False, PedRagdoll.DefaultTarget)
                            AnimationPlayer2.Run(PropTrackers(index), AnimationPlayer2.EntryTarget)
                            ' The ped-level animation call runs only if the entity still exists.
                            ' The tracker-level call above runs either way.
                            If EntityChecker.Exists(DirectCast(DirectCast(PropTrackers(index).Context, PedContext).Target, Entity), EntityChecker.DefaultTarget) Then
                                AnimationPlayer2.Run(DirectCast(PropTrackers(index).Context, PedContext).Target, AnimationPlayer2.PedTarget)
                            End If
                            RemoveTracker(PropTrackers, index)
                        Catch ex As Exception
                        End Try
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' The mirror of ReleaseAllGrabbed: it acts only on trackers whose ped is armed and removes
        ''' them with RemoveAt, not RemoveTracker.
        ''' </summary>
        Friend Sub PruneGrabbedEntries(ByVal force As Boolean)
            Try
                ' Counts through CountTrackers but then indexes PropTrackers directly, so both
                ' must describe the same list.
                Dim lastIndex As Integer = CountTrackers(PropTrackers) - 1
                For index As Integer = lastIndex To 0 Step -1
                    Try
                        If DirectCast(PropTrackers(index).Context, PedContext).IsArmed2 Then
                            PedRagdoll.Apply(DirectCast(DirectCast(PropTrackers(index).Context, PedContext).Target, Ped), 1000, 1000, CType(-666, PedAnimations.TRagdollType), True, True, False, PedRagdoll.DefaultTarget)
                            AnimationPlayer2.Run(PropTrackers(index), AnimationPlayer2.EntryTarget)
                            If EntityChecker.Exists(DirectCast(DirectCast(PropTrackers(index).Context, PedContext).Target, Entity), EntityChecker.DefaultTarget) Then
                                AnimationPlayer2.Run(DirectCast(PropTrackers(index).Context, PedContext).Target, AnimationPlayer2.PedTarget)
                            End If
                            PropTrackers.RemoveAt(index)
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only when loading has finished or failed, the archive snapshot is empty,
        ''' retries are enabled, and both the time since LoadTime and the time since RetryTime are
        ''' under RetryCount. Any other case returns False.
        ''' </summary>
        Friend Function IsCooldownElapsed() As Boolean
            Dim now As DateTime
            Dim span As TimeSpan
            ' ArchiveHandle is cast here with no null check, so it must hold a PedContext whenever
            ' the load flags are set.
            If (IsLoadDone OrElse IsLoadFailed) AndAlso GetSnapshotCount(DirectCast(ArchiveHandle, PedContext).Snapshot) = 0 AndAlso IsRetryEnabled Then
                now = ClockHelper.GetNow(ClockHelper.NowTarget)
                span = TimeMath.Subtract(now, LoadTime, TimeMath.DefaultTarget)
                ' Once the full window since LoadTime has passed, retries stop for good, whatever
                ' RetryTime holds.
                If TimeSpanMath.GetTotal(span, TimeSpanMath.DefaultTarget) >= RetryCount Then
                    Return False
                End If
                now = ClockHelper.GetNow(ClockHelper.NowTarget)
                span = TimeMath.Subtract(now, RetryTime, TimeMath.DefaultTarget)
                Return TimeSpanMath.GetTotal(span, TimeSpanMath.DefaultTarget) < RetryCount
            End If
            Return False
        End Function

        ''' <summary>
        ''' Runs the per-call steering of the player's current vehicle. RetryDelay holds the value
        ''' steered and IsRetryLocked marks that it was seeded from the vehicle.
        ''' </summary>
        Private Sub UpdateCarryState()
            Dim vehicle As Vehicle = Nothing
            Dim candidate As Vehicle = EntityLookup.GetVehicle(ModelLookup.Resolve(GameWorld.GetPlayer(GameWorld.DefaultTarget), ModelLookup.DefaultTarget), EntityLookup.DefaultTarget)
            Dim model As Model
            Dim isCandidateValid As Boolean = False

            If EntityChecker.Exists(candidate, EntityChecker.DefaultTarget) Then
                model = ModelLoader2.GetModel(candidate, ModelLoader2.DefaultTarget)
                isCandidateValid = ModelFilter.IsMatch(model, ModelFilter.DefaultTarget)
            End If

            ' If there is no vehicle or its model fails the filter, the lock is cleared, so the
            ' next valid vehicle seeds RetryDelay again.
            If Not isCandidateValid Then
                IsRetryLocked = False
                Return
            End If

            vehicle = candidate
            ' Seeds RetryDelay from the vehicle only on the first valid call. Later calls keep the
            ' value adjusted by input.
            If Not IsRetryLocked Then
                IsRetryLocked = True
                RetryDelay = HeadingGetter.GetValue(vehicle, HeadingGetter.DefaultTarget)
            End If

            ' The native call takes the vehicle and the current RetryDelay on every valid call,
            ' before the threshold and input checks.
            NativeInvoker.Call(CType(&HAA0BC91BE0B796E3UL, Hash), New InputArgument() {NativeArgs.FromObject(candidate, NativeArgs.DefaultTarget), NativeArgs2.FromValue(RetryDelay, NativeArgs2.DefaultTarget)}, NativeInvoker.DefaultTarget)

            ' A RetryAttempts of zero or less turns this check off. Otherwise the rounded
            ' RetryDelay must be strictly above it: with a limit of 10, 10.4 rounds to 10 and does
            ' not trigger, while 10.6 rounds to 11 and does.
            If RetryAttempts > 0 AndAlso MathUtil2.Round(RetryDelay, MathUtil2.DefaultTarget) > RetryAttempts Then
                AnimationPlayer2.Run(BoneLookup.GetPed(ModelLookup.Resolve(GameWorld.GetPlayer(GameWorld.DefaultTarget), ModelLookup.DefaultTarget), BoneLookup.DefaultTarget), AnimationPlayer2.BoneTarget)
                BoneAttacher.Attach(BoneLookup.GetPed(ModelLookup.Resolve(GameWorld.GetPlayer(GameWorld.DefaultTarget), ModelLookup.DefaultTarget), BoneLookup.DefaultTarget), vehicle, BoneAttacher.DefaultTarget)
                ' The 200 ms pause comes after the bone attach and before the vehicle attach, and
                ' the method returns without reading input.
                PriorityHelper.Delay(200, PriorityHelper.DefaultTarget)
                VehicleAttacher.Attach(SharedBuffer, vehicle, ModelLookup.Resolve(GameWorld.GetPlayer(GameWorld.DefaultTarget), ModelLookup.DefaultTarget), True, False, Nothing, VehicleAttacher.DefaultTarget)
                Return
            End If

            If ArchiveHandle IsNot Nothing Then
                If ControlState.IsPressed(PedAnimations.controls.INPUT_MOVE_UP_ONLY, ControlState.DefaultTarget) Then
                    ' Crossing zero upward moves twice as far. From -0.3, one press gives -0.1,
                    ' which is still negative, so another 0.2 is added and the result is 0.1.
                    RetryDelay += 0.2
                    If RetryDelay < 0.0 Then
                        RetryDelay += 0.2
                    End If
                ElseIf ControlState.IsPressed(PedAnimations.controls.INPUT_MOVE_DOWN_ONLY, ControlState.DefaultTarget) Then
                    RetryDelay -= 0.2
                    ' The same doubling applies going down. From 0.3, one press gives 0.1, which
                    ' is still positive, so the result is -0.1.
                    If RetryDelay > 0.0 Then
                        RetryDelay -= 0.2
                    End If
                ElseIf ControlState.IsPressed(PedAnimations.controls.INPUT_JUMP, ControlState.DefaultTarget) Then
                    ' Jump adds a fixed 5.0 and plays a sound on ArchiveHandle. The checks are
                    ' ElseIf, so only one control is handled per call.
                    RetryDelay += 5.0
                    AudioUtil.Play(ArchiveHandle, Nothing, 20, True, 1.0, AudioUtil.DefaultTarget)
                End If
            Else
                ' With no archive, values above 50 shrink by a tenth per call until they fall to
                ' 50 or below. For example, 60 becomes 54, then 48.6, then stays.
                If RetryDelay > 50.0 Then
                    RetryDelay *= 0.9
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads the SaveHandle menu caption, stores the matching grab animation on the ped's item,
        ''' and pushes it to the grab controller. A caption that matches none of the three texts
        ''' leaves the stored value unchanged, but the steps after the chain still run.
        ''' </summary>
        Private Sub ApplyGrabAnimation(ByRef context As PedContext)
            If DirectCast(SelectionReader.GetSelection(SaveHandle, SelectionReader.DefaultTarget).Caption, String) = TextTable.GetText(1726, TextTable.TextTarget) Then
                EntityNatives.GetItem(context.ban, TextTable.GetText(22222, TextTable.TextTarget), "", "", EntityNatives.DefaultTarget).Value = GrabController.GrabAnimator.TGrabAnim.oneHand
            ElseIf DirectCast(SelectionReader.GetSelection(SaveHandle, SelectionReader.DefaultTarget).Caption, String) = TextTable.GetText(1784, TextTable.TextTarget) Then
                EntityNatives.GetItem(context.ban, TextTable.GetText(22222, TextTable.TextTarget), "", "", EntityNatives.DefaultTarget).Value = GrabController.GrabAnimator.TGrabAnim.oneHandOnRightSide
            ElseIf DirectCast(SelectionReader.GetSelection(SaveHandle, SelectionReader.DefaultTarget).Caption, String) = TextTable.GetText(1838, TextTable.TextTarget) Then
                EntityNatives.GetItem(context.ban, TextTable.GetText(22222, TextTable.TextTarget), "", "", EntityNatives.DefaultTarget).Value = GrabController.GrabAnimator.TGrabAnim.twoHands
            End If

            EntityCleanup.Refresh(context.ban, EntityCleanup.DefaultTarget)
            EntityMarker.Update(context, EntityMarker.ActivateTarget)
            ' Writes the numeric GrabAnimation value from Config, turned to text, into the ped's
            ' item. This assumes Config reflects the value just set.
            ItemLookup.Find(HandleResolver.Resolve(context.ban, HandleResolver.DefaultTarget), TextTable.GetText(17676, TextTable.TextTarget), ItemLookup.DefaultTarget).Value = TextTable.GetText(CInt(DirectCast(context.Config, PedSettings).GrabAnimation), TextTable.NumberTarget)
            AnimationSync.Apply(DirectCast(context.Data, GrabController).Actor, DirectCast(context.Config, PedSettings).GrabAnimation, DirectCast(context.Config, PedSettings).IsGrabbing, AnimationSync.DefaultTarget)

            ' When ArchiveHandle belongs to the same mod file, its marker is reset and its
            ' animation is synced again, so both contexts stay aligned.
            If ArchiveHandle IsNot Nothing AndAlso DirectCast(DirectCast(DirectCast(ArchiveHandle, PedContext)._followTarget, ModManager.ModEntry).FilePath, String) = DirectCast(DirectCast(context._followTarget, ModManager.ModEntry).FilePath, String) Then
                EntityMarker.Update(DirectCast(ArchiveHandle, PedContext).Config, EntityMarker.ResetTarget)
                AnimationSync.Apply(DirectCast(DirectCast(ArchiveHandle, PedContext).Data, GrabController).Actor, DirectCast(DirectCast(ArchiveHandle, PedContext).Config, PedSettings).GrabAnimation, DirectCast(DirectCast(ArchiveHandle, PedContext).Config, PedSettings).IsGrabbing, AnimationSync.DefaultTarget)
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as ApplyGrabAnimation, but driven by the LoadHandle menu. It maps one of
        ''' six captions to a movement mode, and its text mirror holds MovementMode. No animation
        ''' sync follows.
        ''' </summary>
        Private Sub ApplyCarryMode(ByRef context As PedContext)
            If DirectCast(SelectionReader.GetSelection(LoadHandle, SelectionReader.DefaultTarget).Caption, String) = TextTable.GetText(1960, TextTable.TextTarget) Then
                EntityNatives.GetItem(context.ban, TextTable.GetText(22254, TextTable.TextTarget), "", "", EntityNatives.DefaultTarget).Value = PedContext.BlipTarget.TMode.ripOff
            ElseIf DirectCast(SelectionReader.GetSelection(LoadHandle, SelectionReader.DefaultTarget).Caption, String) = TextTable.GetText(2040, TextTable.TextTarget) Then
                EntityNatives.GetItem(context.ban, TextTable.GetText(22254, TextTable.TextTarget), "", "", EntityNatives.DefaultTarget).Value = PedContext.BlipTarget.TMode.carry
            ElseIf DirectCast(SelectionReader.GetSelection(LoadHandle, SelectionReader.DefaultTarget).Caption, String) = TextTable.GetText(2002, TextTable.TextTarget) Then
                EntityNatives.GetItem(context.ban, TextTable.GetText(22254, TextTable.TextTarget), "", "", EntityNatives.DefaultTarget).Value = PedContext.BlipTarget.TMode.grab
            ElseIf DirectCast(SelectionReader.GetSelection(LoadHandle, SelectionReader.DefaultTarget).Caption, String) = TextTable.GetText(2082, TextTable.TextTarget) Then
                EntityNatives.GetItem(context.ban, TextTable.GetText(22254, TextTable.TextTarget), "", "", EntityNatives.DefaultTarget).Value = PedContext.BlipTarget.TMode.enterVeh
            ElseIf DirectCast(SelectionReader.GetSelection(LoadHandle, SelectionReader.DefaultTarget).Caption, String) = TextTable.GetText(2144, TextTable.TextTarget) Then
                EntityNatives.GetItem(context.ban, TextTable.GetText(22254, TextTable.TextTarget), "", "", EntityNatives.DefaultTarget).Value = PedContext.BlipTarget.TMode.normalEnterVeh
            ElseIf DirectCast(SelectionReader.GetSelection(LoadHandle, SelectionReader.DefaultTarget).Caption, String) = TextTable.GetText(2208, TextTable.TextTarget) Then
                EntityNatives.GetItem(context.ban, TextTable.GetText(22254, TextTable.TextTarget), "", "", EntityNatives.DefaultTarget).Value = PedContext.BlipTarget.TMode.none
            End If

            EntityCleanup.Refresh(context.ban, EntityCleanup.DefaultTarget)
            EntityMarker.Update(context, EntityMarker.ActivateTarget)
            ItemLookup.Find(HandleResolver.Resolve(context.ban, HandleResolver.DefaultTarget), TextTable.GetText(17722, TextTable.TextTarget), ItemLookup.DefaultTarget).Value = TextTable.GetText(CInt(DirectCast(context.Config, PedSettings).MovementMode), TextTable.NumberTarget)

            ' Only the archive's marker is reset here. Unlike ApplyGrabAnimation, there is no
            ' animation to sync again.
            If ArchiveHandle IsNot Nothing AndAlso DirectCast(DirectCast(DirectCast(ArchiveHandle, PedContext)._followTarget, ModManager.ModEntry).FilePath, String) = DirectCast(DirectCast(context._followTarget, ModManager.ModEntry).FilePath, String) Then
                EntityMarker.Update(DirectCast(ArchiveHandle, PedContext).Config, EntityMarker.ResetTarget)
            End If
        End Sub

    End Class
End Namespace
