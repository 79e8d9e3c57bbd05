' Grabs, swaps and releases a menu entry attached to the player ped. The held entry is kept in
' LogWriter, and its PedContext is kept in ArchiveHandle and ArchivedItems. TryGrabEntity first
' releases whatever is held. Unless the call only asked for a release, it then resolves the new
' entry's model, attaches the entry to the player and builds a fresh PedContext from the shared
' crowd handle and attack profile. Screen fades hide both phases. StopGrabbing, StartGrabbing and
' CancelGrab each show a short help message and pass a different flag set to BuildEntry.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        ''' <summary>
        ''' Entry currently held; Nothing means nothing is grabbed. TryGrabEntity clears it on
        ''' release and sets it before attaching a new one.
        ''' </summary>
        Private LogWriter As Menu2.ModManager.ModEntry
        Private DefaultEvent As Menu.ScriptHost
        Private ActiveModelHandle As PedTracking.PedSystem.Crowds
        ''' <summary>
        ''' Context of the current grab, created together with the attach and removed from
        ''' ArchivedItems when the grab is released.
        ''' </summary>
        Private ArchiveHandle As PedContext
        Private SaveHandle As Menu.ScriptHost
        Private Shared DefaultProfile As Game.Animation.AttackProfile
        Private Shared OverlayHandleA As Menu.ScriptHost.Incidents

        ''' <summary>
        ''' Works as a toggle: passing the held entry or Nothing releases the current grab, and any
        ''' other entry replaces it. Fading only happens when fadeScreen is True and ModelLoader
        ''' reports it is not busy.
        ''' </summary>
        Friend Sub TryGrabEntity(ByVal entry As Menu2.ModManager.ModEntry, Optional ByVal fadeScreen As Boolean = True, Optional ByVal grabForce As Integer = 100)
            Diagnostics2.Execute(Diagnostics2.ResetAction)
            MessageSender.Send(MenuHandle2, MessageSender.SendAction)
            OverlayHandleA.IsVisibleBody = True
            ' If the overlay state check returns True, the call stops here, before the player
            ' animation and before any release.
            If BoolHelper.ToBool(StateChecker.Check(OverlayHandleA, False, False, False, StateChecker.CheckAction), BoolHelper.ConvertAction) Then
                Exit Sub
            End If
            AnimationControl.Apply(ModelLookup.Resolve(GameWorld.Fetch(GameWorld.PlayerSource), ModelLookup.ResolveAction), False, AnimationControl.PlayerAction)
            ' Computed before LogWriter is cleared, so it compares against the entry held when the
            ' call began. Example: holding A and passing A gives True, so A is released and
            ' nothing new is grabbed.
            Dim releaseOnly As Boolean = LogWriter Is entry OrElse entry Is Nothing
            Dim useFade As Boolean = Not ModelLoader.IsBusy(ModelLoader.BusyAction) AndAlso fadeScreen

            ' The release phase runs only when something is held. With nothing held and a Nothing
            ' entry, there is nothing to do.
            If LogWriter IsNot Nothing Then
                If useFade Then
                    ' Fades out and waits the same 1000 ms, so the release happens behind a dark
                    ' screen.
                    ScreenFade.Fade(True, 1000, ScreenFade.FadeAction)
                    Delays.Pause(1000, Delays.PauseAction)
                End If
                Try
                    ' The second argument is True for a pure release and False when replacing.
                    AnimationControl.Apply(ArchiveHandle, entry Is Nothing OrElse entry Is LogWriter, AnimationControl.TargetAction)
                    ActionInvoker.Release(LogWriter, False, False, ActionInvoker.ReleaseAction)
                    LogWriter = Nothing
                    ' The context is removed from ArchivedItems before its reference is dropped,
                    ' so the list holds no context for a released entry.
                    ArchivedItems.Remove(ArchiveHandle)
                    ArchiveHandle = Nothing
                    ' After the release, two player hotkey bindings are set with the values 200
                    ' and 100.
                    HotkeyBinder.Bind(ModelLookup.Resolve(GameWorld.Fetch(GameWorld.PlayerSource), ModelLookup.ResolveAction), 200, HotkeyBinder.FirstBinding)
                    HotkeyBinder.Bind(ModelLookup.Resolve(GameWorld.Fetch(GameWorld.PlayerSource), ModelLookup.ResolveAction), 100, HotkeyBinder.SecondBinding)
                Catch ex As Exception
                    Notifications.Show(TextFormatter.Format(ListFormatter.Join(MessageFormatter.Compose(HashLookup.GetText(19556, HashLookup.TextTable), Converter.Describe(ex, Converter.DescribeAction), HashLookup.GetText(19608, HashLookup.TextTable), MessageFormatter.ComposeAction), ExceptionDetails.Trace(ex, ExceptionDetails.TraceAction), ListFormatter.JoinAction), TextFormatter.FormatAction), True, False, True, "", 0, Notifications.ShowAction)
                End Try
                ' A pure release fades back in and stops here. A replace continues with the screen
                ' still faded out.
                If releaseOnly Then
                    If useFade Then
                        ScreenFade.Fade(False, 1000, ScreenFade.FadeAction)
                    End If
                    Exit Sub
                End If
                ' The screen is already dark from the release, so the grab skips its own fade-out.
                ' The fade-in after the attach block restores the screen.
                useFade = False
            ElseIf entry Is Nothing Then
                Exit Sub
            End If

            ' The model is taken from the entry at index 0 and handed to ModelUnloader before the
            ' entry check.
            Dim model As GTA.Model = Bones.GetModel(entry, 0, Bones.ModelAction)
            ModelUnloader.Release(model, ModelUnloader.ReleaseAction)
            ' For an entry failing this check, a True prompt result cancels the grab; either way
            ' the event timestamp is refreshed. A cancel fades the screen back in, as a replace
            ' may have faded it out for the release.
            If Not ObjectChecks.Check(entry, ObjectChecks.EntryCheck) Then
                If BoolHelper.ToBool(TextStyle.Apply(Logger.Prompt(MessageFormatter.Compose(HashLookup.GetText(19616, HashLookup.TextTable), entry.Title, HashLookup.GetText(19670, HashLookup.TextTable), MessageFormatter.ComposeAction), LookupHashOne, True, HashLookup.GetText(19844, HashLookup.TextTable), True, 0.3, 0, 80, HashLookup.GetText(19852, HashLookup.TextTable), 0, Logger.PromptAction), TextStyle.ApplyAction), BoolHelper.ConvertAction) Then
                    DefaultEvent.CreatedAt = Clock.GetTime(Clock.TimeAction)
                    ScreenFade.Fade(False, 1000, ScreenFade.FadeAction)
                    Exit Sub
                End If
                DefaultEvent.CreatedAt = Clock.GetTime(Clock.TimeAction)
            End If
            ' Set before the attach attempt, so it holds the new entry even if the block below
            ' throws.
            LogWriter = entry

            If useFade Then
                ' A fresh grab fades out over 500 ms but waits 1000 ms before attaching.
                ScreenFade.Fade(True, 500, ScreenFade.FadeAction)
                Delays.Pause(1000, Delays.PauseAction)
            End If
            Try
                EntityStateSetter.SetState(ModelLookup.Resolve(GameWorld.Fetch(GameWorld.PlayerSource), ModelLookup.ResolveAction), True, True, EntityStateSetter.SetAction)
                ' The player's position is saved before the ped is placed and the entry is
                ' attached.
                PositionSaver.Save(EntityPosition.GetPosition(ModelLookup.Resolve(GameWorld.Fetch(GameWorld.PlayerSource), ModelLookup.ResolveAction), EntityPosition.PositionAction), PositionSaver.SaveAction)
                PedPlacer.Place(ModelLookup.Resolve(GameWorld.Fetch(GameWorld.PlayerSource), ModelLookup.ResolveAction), 1, PedPlacer.GroundPlacement)
                EntryAttacher.Attach(entry, ModelLookup.Resolve(GameWorld.Fetch(GameWorld.PlayerSource), ModelLookup.ResolveAction), False, False, False, True, 100, EntryAttacher.AttachAction)
                ArchiveHandle = New PedContext(ModelLookup.Resolve(GameWorld.Fetch(GameWorld.PlayerSource), ModelLookup.ResolveAction), entry, ActiveModelHandle, DefaultProfile)
                ' Maps the grab animation to the menu line's selection: oneHand gives 0,
                ' oneHandOnRightSide gives 1, twoHands gives 2. Any other value leaves the
                ' selection unchanged.
                If ArchiveHandle.Config.GrabAnimation = Grabbing.GrabController.GrabAnimator.TGrabAnim.oneHand Then
                    SaveHandle.CurrentLine.SelectedIndex = 0
                ElseIf ArchiveHandle.Config.GrabAnimation = Grabbing.GrabController.GrabAnimator.TGrabAnim.oneHandOnRightSide Then
                    SaveHandle.CurrentLine.SelectedIndex = 1
                ElseIf ArchiveHandle.Config.GrabAnimation = Grabbing.GrabController.GrabAnimator.TGrabAnim.twoHands Then
                    SaveHandle.CurrentLine.SelectedIndex = 2
                End If
                ' Flying configs place the player again with the air placement, after the ground
                ' placement above.
                If ArchiveHandle.Config.IsFlying Then
                    PedPlacer.Place(ModelLookup.Resolve(GameWorld.Fetch(GameWorld.PlayerSource), ModelLookup.ResolveAction), 1, PedPlacer.AirPlacement)
                End If
                ' Added last, so the context enters ArchivedItems only if every earlier step in
                ' the block completes.
                ArchivedItems.Add(ArchiveHandle)
            Catch ex As Exception
                Notifications.Show(TextFormatter.Format(ListFormatter.Join(MessageFormatter.Compose(HashLookup.GetText(19868, HashLookup.TextTable), Converter.Describe(ex, Converter.DescribeAction), HashLookup.GetText(19608, HashLookup.TextTable), MessageFormatter.ComposeAction), ExceptionDetails.Trace(ex, ExceptionDetails.TraceAction), ListFormatter.JoinAction), TextFormatter.FormatAction), True, False, True, "", 0, Notifications.ShowAction)
            End Try
            ' Runs on every path that reaches here, including when fading was disabled. It fades
            ' in after either the fresh 500 ms fade-out or the release's fade-out.
            ScreenFade.Fade(False, 1000, ScreenFade.FadeAction)

            ' The timestamp is refreshed after a grab attempt that reaches this point, when the
            ' event object exists.
            If DefaultEvent IsNot Nothing Then
                DefaultEvent.CreatedAt = Clock.GetTime(Clock.TimeAction)
            End If
            ' Shows a 7000 ms help text when CachedModelRef fails the model check.
            If Not ObjectChecks.Check(CachedModelRef, ObjectChecks.ModelCheck) Then
                HelpMessages.Show(HashLookup.GetText(19918, HashLookup.TextTable), 7000, False, HelpMessages.DisplayAction)
            End If
        End Sub

        ''' <summary>
        ''' Shows a 3000 ms help text built from a fixed string and the entry's description, then
        ''' calls BuildEntry with all three flags False.
        ''' </summary>
        Friend Sub StopGrabbing(ByVal entry As Menu2.ModManager.ModEntry)
            HelpMessages.Show(BlipFactory.Combine(HashLookup.GetText(20124, HashLookup.TextTable), entry.Description, BlipFactory.CombineAction), 3000, False, HelpMessages.DisplayAction)
            BuildEntry(entry, False, False, False)
        End Sub

        ''' <summary>
        ''' Same pattern as StopGrabbing, but passes True as BuildEntry's first flag.
        ''' </summary>
        Friend Sub StartGrabbing(ByVal entry As Menu2.ModManager.ModEntry)
            HelpMessages.Show(BlipFactory.Combine(HashLookup.GetText(20150, HashLookup.TextTable), entry.Description, BlipFactory.CombineAction), 3000, False, HelpMessages.DisplayAction)
            BuildEntry(entry, True, False, False)
        End Sub

        ''' <summary>
        ''' Same pattern, but passes True only as BuildEntry's second flag.
        ''' </summary>
        Friend Sub CancelGrab(ByVal entry As Menu2.ModManager.ModEntry)
            HelpMessages.Show(BlipFactory.Combine(HashLookup.GetText(20178, HashLookup.TextTable), entry.Description, BlipFactory.CombineAction), 3000, False, HelpMessages.DisplayAction)
            BuildEntry(entry, False, True, False)
        End Sub
    End Class
End Namespace
