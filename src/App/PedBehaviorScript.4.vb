' Builds attacker peds from a mod entry and routes key presses through the overlay, the menu and
' the script. BuildEntry passes several gates on OverlayHandleA, OverlayHandleB and the entry
' matcher, then picks a spawn point near the player for one of three modes. It then creates an
' AttackState and files its PedContext in PendingItems or SpawnedEntities with a crowd role.
' OnKeyDown offers each key to OverlayHandle first, then MenuHandle2, and otherwise to the
' script's own dispatch. When the menu consumes a key, the archived contexts are written back to
' their entries' INI configs.
Imports System.Runtime.CompilerServices
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

#Region "Functions"
        ''' <summary>
        ''' Returns the new PedContext, or Nothing when a gate rejects the build or the AttackState
        ''' does not come up active. The mode comes from If/ElseIf, so inFront wins over fromAbove,
        ''' and with neither flag set the default attacker mode runs. skipAutoStart only bypasses
        ''' the OverlayHandleB gate.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function BuildEntry(ByVal entry As Global.Menu2.ModManager.ModEntry, Optional ByVal inFront As Boolean = False, Optional ByVal fromAbove As Boolean = False, Optional ByVal skipAutoStart As Boolean = False) As PedContext
            ' While disabled, the method sends a notify message and writes a log entry, then
            ' returns without spawning anything.
            If Not IsDisabled Then
                MessageSender.Send(Me, MessageSender.Notify)
                Logger.Write(HashLookup.GetText(20208, HashLookup.TextDecoder), CStr(LookupHashOne), False, HashLookup.GetText(19844, HashLookup.TextDecoder), True, 0.3, 0, 80, HashLookup.GetText(19852, HashLookup.TextDecoder), 0, Logger.WriteEntry)
                ' Every rejection path stamps CreatedAt on each menu of OverlayHandleA with the
                ' current game time before returning Nothing.
                For Each effect As Global.Menu.ScriptHost In CType(OverlayHandleA, Global.Menu.ScriptHost.Incidents).Menus
                    effect.CreatedAt = Clock.GetTime(Clock.GameTime)
                Next
                Return Nothing
            End If

            ' OverlayHandleA is made visible before its state is queried, and a true result aborts
            ' the build.
            CType(OverlayHandleA, Global.Menu.ScriptHost.Incidents).IsVisibleBody = True
            If BoolHelper.Check(StateQuery.Run(OverlayHandleA, ObjectChecks.Test(OverlayHandleA, ObjectChecks.HasState), False, False, StateQuery.Evaluate), BoolHelper.Evaluate) Then
                For Each effect As Global.Menu.ScriptHost In CType(OverlayHandleA, Global.Menu.ScriptHost.Incidents).Menus
                    effect.CreatedAt = Clock.GetTime(Clock.GameTime)
                Next
                Return Nothing
            End If

            Dim autoStart As Boolean
            If skipAutoStart Then
                autoStart = False
            Else
                ' autoStart follows OverlayHandleA's IsCritical flag unless skipAutoStart forces
                ' it off.
                autoStart = CType(OverlayHandleA, Global.Menu.ScriptHost.Incidents).IsCritical
            End If

            If autoStart Then
                ' OverlayHandleB is shown, given a target text and queried only in the auto-start
                ' case, and a true result aborts just like the first gate.
                CType(OverlayHandleB, Global.Menu.ScriptHost.Incidents).IsVisibleBody = True
                CType(OverlayHandleB, Global.Menu.ScriptHost.Incidents).Target = HashLookup.GetText(20308, HashLookup.TextDecoder)
                If BoolHelper.Check(StateQuery.Run(OverlayHandleB, ObjectChecks.Test(OverlayHandleB, ObjectChecks.HasState), False, False, StateQuery.Evaluate), BoolHelper.Evaluate) Then
                    For Each effect As Global.Menu.ScriptHost In CType(OverlayHandleA, Global.Menu.ScriptHost.Incidents).Menus
                        effect.CreatedAt = Clock.GetTime(Clock.GameTime)
                    Next
                    Return Nothing
                End If
            End If

            ' A normalised name match of the entry against LookupHashOne and DefaultEvent is the
            ' last gate before spawning.
            If BoolHelper.Check(TextStyle.Apply(EntryMatcher.Match(entry, CStr(LookupHashOne), CType(DefaultEvent, Global.Menu.ScriptHost), EntryMatcher.ByName), TextStyle.Normalize), BoolHelper.Evaluate) Then
                For Each effect As Global.Menu.ScriptHost In CType(OverlayHandleA, Global.Menu.ScriptHost.Incidents).Menus
                    effect.CreatedAt = Clock.GetTime(Clock.GameTime)
                Next
                Return Nothing
            End If

            Dim direction As Vector3 = VectorFactory.Get(VectorFactory.Forward)
            ' Z is cleared without rescaling, so the 150 and 100 steps run flat along the ground
            ' and are shortened by any vertical tilt the vector had.
            direction.Z = 0.0F
            Dim origin As Vector3
            Dim spawnPosition As Vector3
            If inFront Then
                ' With the player at (0,0,10) and direction (1,0,0), origin is (150,0,60), and the
                ' spawn point is then offset 25 around that origin.
                origin = VectorOps.Combine(VectorOps.Combine(EntityPosition.Get(ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), EntityPosition.Position), FloatMath.Scale(direction, 150.0F, FloatMath.Multiply), VectorOps.Add), FloatMath.Scale(VectorFactory.Get(VectorFactory.Up), 50.0F, FloatMath.Multiply), VectorOps.Add)
                spawnPosition = RotationFactory.Offset(origin, 25.0F, RotationFactory.AroundHandle)
            ElseIf fromAbove Then
                ' This snaps the point 100 ahead and 50 up to the nearest street node of any type,
                ' then lifts it 25 so the ped starts above the road.
                spawnPosition = VectorOps.Combine(StreetLocator.Find(VectorOps.Combine(VectorOps.Combine(EntityPosition.Get(ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), EntityPosition.Position), FloatMath.Scale(direction, 100.0F, FloatMath.Multiply), VectorOps.Add), FloatMath.Scale(VectorFactory.Get(VectorFactory.Up), 50.0F, FloatMath.Multiply), VectorOps.Add), Global.Game.Animation.streetType.[any], 0.0, 0.0, StreetLocator.NearestNode), FloatMath.Scale(VectorFactory.Get(VectorFactory.Up), 25.0F, FloatMath.Multiply), VectorOps.Add)
            Else
                origin = EntityPosition.Get(ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), EntityPosition.Position)
                ' In default mode the spawn point is offset 50 around the player's own position
                ' and then raised 50.
                spawnPosition = VectorOps.Combine(RotationFactory.Offset(origin, 50.0F, RotationFactory.AroundHandle), FloatMath.Scale(VectorFactory.Get(VectorFactory.Up), 50.0F, FloatMath.Multiply), VectorOps.Add)
            End If

            Dim state As New AttackState(entry, CType(ActiveModelHandle, Global.PedTracking.PedSystem.Crowds), CType(DefaultProfile, Global.Game.Animation.AttackProfile), spawnPosition)
            ' An inactive state shows a three-second help message built around DisplayLabel and
            ' returns Nothing without touching any list.
            If Not state.IsActive Then
                HelpMessages.Show(MessageFormatter.Format(HashLookup.GetText(20474, HashLookup.TextDecoder), CStr(DisplayLabel), HashLookup.GetText(20508, HashLookup.TextDecoder), MessageFormatter.ConcatSlot), 3000, False, HelpMessages.Display)
                Return Nothing
            End If

            If inFront Then
                state.LastEntity = ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character)
                CType(state.Context, PedContext).IsTracking = True
                PendingItems.Add(CType(state.Context, PedContext))
                HelpMessages.Show(HashLookup.GetText(20366, HashLookup.TextDecoder), 3000, False, HelpMessages.Display)
                ' ComboCount is read after the Add, so it includes the context just queued. Here
                ' it uses Count directly, whereas the other two modes go through CountItems.
                state.ComboCount = CShort(PendingItems.Count)
                CType(state.Context, PedContext).CrowdMember = GroupAssigner.Assign(ActiveModelHandle, CType(CType(state.Context, PedContext).Target, GTA.Ped), GroupAssigner.AsFollower)
            ElseIf fromAbove Then
                CType(state.Context, PedContext).IsAirborne = True
                ' An airborne spawn starts at a fixed health of 30 and joins the crowd in the
                ' guard role.
                state.Health = 30.0
                PendingItems.Add(CType(state.Context, PedContext))
                HelpMessages.Show(HashLookup.GetText(20402, HashLookup.TextDecoder), 3000, False, HelpMessages.Display)
                state.ComboCount = CShort(CountItems(PendingItems))
                CType(state.Context, PedContext).CrowdMember = GroupAssigner.Assign(ActiveModelHandle, CType(CType(state.Context, PedContext).Target, GTA.Ped), GroupAssigner.AsGuard)
            Else
                state.Source = ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character)
                ' In default mode the context is attached to the player, marked armed and stored
                ' in SpawnedEntities rather than PendingItems.
                NativeCover.Apply(state.Context, ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), NativeCover.Attach)
                CType(state.Context, PedContext).IsArmed2 = True
                SpawnedEntities.Add(CType(state.Context, PedContext))
                HelpMessages.Show(HashLookup.GetText(20440, HashLookup.TextDecoder), 3000, False, HelpMessages.Display)
                state.ComboCount = CShort(CountItems(SpawnedEntities))
                CType(state.Context, PedContext).CrowdMember = GroupAssigner.Assign(ActiveModelHandle, CType(CType(state.Context, PedContext).Target, GTA.Ped), GroupAssigner.AsAttacker)
            End If

            Return CType(state.Context, PedContext)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            ' While input is blocked, every key is dropped before any handler sees it.
            If IsInputBlocked Then
                Return
            End If

            Dim overlayHandled As Boolean
            If OverlayHandle Is Nothing Then
                overlayHandled = False
            Else
                ' OverlayHandle gets the first chance at a key, so a key it consumes never reaches
                ' MenuHandle2 or the script.
                overlayHandled = MenuInput.Handle(OverlayHandle, e, MenuInput.ForOverlay)
            End If

            If overlayHandled Then
                If ArchiveHandle IsNot Nothing Then
                    EntityMarker.Mark(ArchiveHandle, EntityMarker.Archived)
                End If
                ' If the overlay closed while handling the key, the main menu is shown again.
                If Not ObjectChecks.Test(OverlayHandle, ObjectChecks.IsOpen) Then
                    MessageSender.Send(MenuHandle, MessageSender.Show)
                End If
                Return
            End If

            Dim menuHandled As Boolean
            If MenuHandle2 IsNot Nothing Then
                menuHandled = MenuInput.Handle(MenuHandle2, e, MenuInput.ForMenu)
            Else
                ' menuHandled can only be true when MenuHandle2 exists, so the code after the next
                ' block may use MenuHandle2 without a null check.
                menuHandled = False
            End If

            If Not menuHandled Then
                ' IsSelectionDirty is checked after the script's own dispatch, so the value left
                ' in that flag decides whether OverlayHandle2 also receives the key.
                KeyDispatcher.Dispatch(Me, KeyReader.Read(e, KeyReader.KeyCode), KeyDispatcher.ToScript)
                If IsSelectionDirty Then
                    Return
                End If
                If OverlayHandle2 IsNot Nothing Then
                    KeyDispatcher.Dispatch(OverlayHandle2, KeyReader.Read(e, KeyReader.KeyCode), KeyDispatcher.ToOverlay)
                End If
                Return
            End If

            If ArchiveHandle IsNot Nothing Then
                ' When the menu consumes a key, the current archive context is saved through its
                ' follow target's INI config first.
                EntitySaver.Save(CType(ArchiveHandle, PedContext).Handle, CType(CType(CType(ArchiveHandle, PedContext)._followTarget, Global.Menu2.ModManager.ModEntry).Config, Global.IniStorage.IniFile), EntitySaver.WriteEntry)
            End If

            ' Each archived context is marked removed and then saved, so its last state reaches
            ' its entry's config.
            For Each archived As PedContext In ArchivedItems
                EntityMarker.Mark(archived, EntityMarker.Removed)
                EntitySaver.Save(archived.Handle, CType(CType(archived._followTarget, Global.Menu2.ModManager.ModEntry).Config, Global.IniStorage.IniFile), EntitySaver.WriteEntry)
            Next

            ' Prop trackers are only marked cleared here. They are not saved.
            For Each tracker As AttackState In PropTrackers
                EntityMarker.Mark(tracker, EntityMarker.Cleared)
            Next

            ' Unless MenuHandle2 is hidden, the handle that HandleResolver resolves from
            ' ActiveEntry is shown.
            If Not ObjectChecks.Test(MenuHandle2, ObjectChecks.IsHidden) Then
                MessageSender.Send(HandleResolver.Resolve(CType(ActiveEntry, PedContext).ban, HandleResolver.ResolveBlip), MessageSender.Show)
            End If
        End Sub
#End Region

    End Class
End Namespace
