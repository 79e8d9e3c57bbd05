' Drives three tasks for the ped behavior script: filling the help display, sending the script's
' stored handles out through message routes, and turning key presses into either dispatched
' commands or the selection of a mod entry. RunSequence shows one heading message and then appends
' a fixed series of text-table lines. RefreshHandles reads the class's handle fields and sends
' each one that is set, choosing the route by handle. HandleKeyPress reads the flags
' IsSelectionDirty, IsDisabled and IsAwaitingConfirm together with ConfigStore. When Control is
' held, it matches the key to an entry, finds the entry with the same file path in the manager's
' list, and then publishes that entry or shows a message.
Namespace App

    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Friend Sub RunSequence()

            ' The heading message is shown first. Each later call adds one line, and every line
            ' gets the same False and True flags, so the lines appear in the order of these calls
            ' and moving a call moves its line in the help list.
            HelpMessenger.Show(TextTable.GetText(12488, TextTable.Data), HelpMessenger.ShowRoute)
            HelpLines.Add(TextTable.GetText(12994, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13016, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13044, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13096, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13128, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13158, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13256, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13304, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13334, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13398, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13424, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13486, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13540, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13586, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13690, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13754, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13812, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13916, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(13936, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14048, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14074, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14188, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14230, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14284, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14324, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14394, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14464, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14526, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14596, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14660, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14694, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14764, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14824, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14876, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(14934, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15038, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15128, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15186, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15248, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15308, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15378, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15412, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15470, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15506, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15564, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15730, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15772, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15806, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15872, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15904, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(15990, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(16040, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(16068, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(16140, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(16244, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(16284, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(16348, TextTable.Data), False, True, HelpLines.AddRoute)
            HelpLines.Add(TextTable.GetText(16412, TextTable.Data), False, True, HelpLines.AddRoute)
        End Sub

        ''' <summary>
        ''' Both the normal path and the Catch block return True, so callers get True whatever
        ''' argument they pass.
        ''' </summary>
        Friend Shared Function TryStartup(Optional ByVal ToBool As Boolean = True) As Boolean

            Try
                Return True
            Catch ex As Exception
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Sends SessionHandle, MenuHandle, SaveHandle and LoadHandle without checking them. Every
        ''' other handle is sent only when it is not Nothing.
        ''' </summary>
        Friend Sub RefreshHandles()

            MessageSender.Send(SessionHandle, MessageSender.PrimaryRoute)

            If DefaultEvent IsNot Nothing Then
                MessageSender.Send(DefaultEvent, MessageSender.PrimaryRoute)
            End If

            If InputHandle IsNot Nothing Then
                MessageSender.Send(InputHandle, MessageSender.PrimaryRoute)
            End If

            MessageSender.Send(MenuHandle, MessageSender.PrimaryRoute)
            MessageSender.Send(SaveHandle, MessageSender.PrimaryRoute)
            MessageSender.Send(LoadHandle, MessageSender.PrimaryRoute)

            ' AndAlso stops at the first failed test, so the cast to PedContext runs only when
            ' ArchiveHandle is set. The context's EntityHandle is sent, not the context itself.
            If ArchiveHandle IsNot Nothing AndAlso DirectCast(ArchiveHandle, PedContext).EntityHandle IsNot Nothing Then
                MessageSender.Send(DirectCast(ArchiveHandle, PedContext).EntityHandle, MessageSender.PrimaryRoute)
            End If

            ' OverlayHandle uses SecondaryRoute and MenuHandle2 uses TertiaryRoute. Every other
            ' send in this method uses PrimaryRoute.
            If OverlayHandle IsNot Nothing Then
                MessageSender.Send(OverlayHandle, MessageSender.SecondaryRoute)
            End If

            If MenuHandle2 IsNot Nothing Then
                MessageSender.Send(MenuHandle2, MessageSender.TertiaryRoute)
            End If
        End Sub

        Friend Sub HandleKeyPress(ByVal key As Keys)

            ' A Keys.None event ends the method here, so neither the dispatcher nor the entry
            ' lookup sees it.
            If key = Keys.None Then
                Exit Sub
            End If

            ' When IsSelectionDirty is set, only normal dispatch is skipped. The confirm branch
            ' below does not depend on this flag, so one key can be dispatched and also select an
            ' entry.
            If Not IsSelectionDirty Then
                KeyDispatcher.Dispatch(Me, key, KeyDispatcher.DispatchRoute)
            End If

            ' Selection needs IsDisabled and IsAwaitingConfirm both true and Control held down.
            ' For example, pressing a key while holding Ctrl with both flags set goes to the
            ' lookup, but the same key without Ctrl does nothing more here.
            If IsDisabled AndAlso IsAwaitingConfirm Then
                If KeyStates.IsDown(Keys.ControlKey, KeyStates.DownRoute) Then
                    ' Find matches the pressed key against ConfigStore. If it returns Nothing, the
                    ' method ends without sending, publishing or showing anything.
                    Dim selected As Menu2.ModManager.ModEntry = EntryLookup.Find(ConfigStore, key, EntryLookup.FindRoute)

                    If selected IsNot Nothing Then
                        ' This send runs before the entry is checked against the list, so it
                        ' happens even when the entry turns out to be missing and the message is
                        ' shown instead.
                        MessageSender.Send(Me, MessageSender.ScriptRoute)

                        ' The match is by FilePath, and a matching entry replaces selected, so the
                        ' object published is the instance held in Entries rather than the one
                        ' Find returned. For example, if Find gives an entry whose path is also in
                        ' Entries, that list instance is published. If no path matches, missing
                        ' stays True.
                        Dim missing As Boolean = True
                        For Each entry As Menu2.ModManager.ModEntry In DirectCast(ConfigStore, Menu2.ModManager).Entries
                            If entry.FilePath = selected.FilePath Then
                                selected = entry
                                missing = False
                                Exit For
                            End If
                        Next

                        If Not missing Then
                            NotifyPublisher.Publish(Me, selected, NotifyPublisher.PublishRoute)
                        Else
                            ' The message text is the string in LookupHashOne followed by a
                            ' text-table string, and it is shown with 3000 and False as the
                            ' remaining arguments.
                            HelpMessages.Show(DirectCast(LookupHashOne, String) & TextTable.GetText(19472, TextTable.Data), 3000, False, HelpMessages.ShowRoute)
                        End If
                    End If
                End If
            End If
        End Sub

    End Class

End Namespace
