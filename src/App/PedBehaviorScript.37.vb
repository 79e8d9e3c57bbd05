' Each of these PedContext methods resets or advances one piece of per-ped state.
' PlayAlertSequence runs when Level is nonzero: it clears flags, distances and blend values and
' stamps LastStrikeTime. It can also disable controls, stop speech or animation pairs and release
' a held priority. UpdateProximity runs only while Phase is 0: it anchors on CachedEntity and
' classifies how far Target is against the 15 and 30 thresholds. RefreshEntries builds Entries
' from Candidates, prunes entries that are no longer available, and hands out the next Anchor2
' from a randomly ordered ActiveActions queue.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Friend Sub PlayAlertSequence()
                ' Setting Level to 0 on the next line makes this a one-shot teardown, so a repeat
                ' call returns at once until Level is raised again.
                If Level = 0 Then Return

                Level = 0
                IsRunning2 = False
                HasStarted = False
                Accumulator = 0.0
                ' Controls are disabled only when this context is the active one.
                If IsActive Then
                    ControlHelper.SetEnabled(False, ControlHelper.SetEnabledHandle)
                End If
                ScriptBinder.Invoke(Me, ScriptBinder.ResetHandle)
                Distance4 = 0.0
                Scale = 0.0
                IsBlocked = False
                IsCombatActive = False
                IsCancelled = False
                IsBlocking = False
                IsArmed3 = False
                BlendSpeed = 1.0
                Offset3 = New Vector3()
                ' LastStrikeTime restarts at the moment of teardown, so later elapsed-time checks
                ' count from here.
                LastStrikeTime = ClockHelper.GetNow(ClockHelper.NowHandle)

                ' The stalled branch stops the stored PrimaryText/SecondaryText pair and then a
                ' fixed set of looked-up pairs, each with the same 1.5 argument.
                If IsEngineStalled Then
                    SpeechHelper.Stop(DirectCast(Target, Ped), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), 1.5, SpeechHelper.StopAnimationHandle)
                    SpeechHelper.Stop(DirectCast(Target, Ped), TextTable.Lookup(13128, TextTable.TableKey), TextTable.Lookup(48094, TextTable.TableKey), 1.5, SpeechHelper.StopAnimationHandle)
                    SpeechHelper.Stop(DirectCast(Target, Ped), TextTable.Lookup(13128, TextTable.TableKey), TextTable.Lookup(48034, TextTable.TableKey), 1.5, SpeechHelper.StopAnimationHandle)
                    SpeechHelper.Stop(DirectCast(Target, Ped), TextTable.Lookup(13128, TextTable.TableKey), TextTable.Lookup(52462, TextTable.TableKey), 1.5, SpeechHelper.StopAnimationHandle)
                    SpeechHelper.Stop(DirectCast(Target, Ped), TextTable.Lookup(13128, TextTable.TableKey), TextTable.Lookup(53224, TextTable.TableKey), 1.5, SpeechHelper.StopAnimationHandle)
                    SpeechHelper.Stop(DirectCast(Target, Ped), TextTable.Lookup(53272, TextTable.TableKey), TextTable.Lookup(53344, TextTable.TableKey), 1.5, SpeechHelper.StopAnimationHandle)
                    SpeechHelper.Stop(DirectCast(Target, Ped), TextTable.Lookup(13016, TextTable.TableKey), TextTable.Lookup(20544, TextTable.TableKey), 1.5, SpeechHelper.StopAnimationHandle)
                    SpeechHelper.Stop(DirectCast(Target, Ped), TextTable.Lookup(13398, TextTable.TableKey), TextTable.Lookup(52320, TextTable.TableKey), 1.5, SpeechHelper.StopAnimationHandle)
                    SpeechHelper.Stop(DirectCast(Target, Ped), TextTable.Lookup(13424, TextTable.TableKey), TextTable.Lookup(52344, TextTable.TableKey), 1.5, SpeechHelper.StopAnimationHandle)
                    ScriptBinder.Invoke(Me, ScriptBinder.StopHandle)
                End If
                ' IsEngineStalled is cleared whichever branch ran.
                IsEngineStalled = False

                ' Priority is released only when IsDescending is set and it holds a positive
                ' value.
                If IsDescending AndAlso Priority > 0 Then
                    PriorityHelper.Release(Priority, PriorityHelper.ReleaseHandle)
                End If
                IsDescending = False
            End Sub

            Friend Sub UpdateProximity()
                ' Phase works as a latch: the first call moves it to 1 and later calls do nothing.
                If Phase <> 0 Then Return

                Phase = 1
                ClearWaypoints(Assignments)
                Anchor = CachedEntity
                IsCombatActive = True
                IsCancelled = True

                ' The measurement starts from CachedEntity if it exists, otherwise from
                ' BasePosition2. A distance of 40 sets IsBlocking, 10 sets IsArmed3, and 20 leaves
                ' both False.
                If EntityChecker.Exists(DirectCast(CachedEntity, Entity), EntityChecker.ExistsHandle) Then
                    IsBlocking = DistanceCalc.Distance(PositionReader.GetPosition(CachedEntity, PositionReader.PositionHandle), PositionReader.GetPosition(Target, PositionReader.PositionHandle), DistanceCalc.DistanceHandle) > 30.0F
                    IsArmed3 = DistanceCalc.Distance(PositionReader.GetPosition(CachedEntity, PositionReader.PositionHandle), PositionReader.GetPosition(Target, PositionReader.PositionHandle), DistanceCalc.DistanceHandle) < 15.0F
                Else
                    IsBlocking = DistanceCalc.Distance(BasePosition2, PositionReader.GetPosition(Target, PositionReader.PositionHandle), DistanceCalc.DistanceHandle) > 30.0F
                    IsArmed3 = DistanceCalc.Distance(BasePosition2, PositionReader.GetPosition(Target, PositionReader.PositionHandle), DistanceCalc.DistanceHandle) < 15.0F
                End If

                ' Both timestamps share the same starting instant.
                LastUpdate2 = ClockHelper.GetNow(ClockHelper.NowHandle)
                LastCheck2 = ClockHelper.GetNow(ClockHelper.NowHandle)
            End Sub

            Friend Sub RefreshEntries()
                ' Rebuilding happens only when there is no Anchor2 or Level is 0; otherwise
                ' LastAnchor just mirrors the current Anchor2.
                If Anchor2 Is Nothing OrElse Level = 0 Then
                    ' Entries is seeded only when it is empty, taking candidates whose TitleText
                    ' is set, with Candidate as the fallback.
                    If Entries.Count = 0 Then
                        For Each item As StateBase In Candidates
                            If item.TitleText Then
                                Entries.Add(item)
                            End If
                        Next
                        If GetMarkerCount(Entries) = 0 Then
                            Entries.Add(DirectCast(Candidate, StateBase))
                        End If
                    End If

                    ' The loop walks backwards so RemoveMarkerAt does not shift indices that are
                    ' still to be visited. Entries with Index -1 skip the lookup and are kept.
                    For index As Integer = GetMarkerCount(Entries) - 1 To 0 Step -1
                        If Entries(index).Index = -1 Then Continue For

                        If EntityLookup.Find(Handle, Entries(index).Index, EntityLookup.FindHandle) Is Nothing OrElse
                           Not EntityLookup.Find(Handle, Entries(index).Index, EntityLookup.FindHandle).IsAvailable Then
                            If ActiveActions.Contains(Entries(index)) Then
                                ActiveActions.Remove(Entries(index))
                            End If
                            RemoveMarkerAt(Entries, index)
                        End If
                    Next

                    ' Pruning can empty the pool, so Candidate is added back to keep at least one
                    ' entry.
                    If GetMarkerCount(Entries) = 0 Then
                        Entries.Add(DirectCast(Candidate, StateBase))
                    End If

                    ' The queue is refilled only when it is exhausted, by drawing random picks
                    ' until every entry is present. For example, Entries A,B,C with picks 2,0,2,1
                    ' gives C,A,B.
                    If GetMarkerCount(ActiveActions) = 0 Then
                        Do While GetMarkerCount(ActiveActions) < Entries.Count
                            Dim pick As Integer = RandomPicker.Next(PedBehaviorScript.ChannelHandle, 0, GetMarkerCount(Entries), RandomPicker.NextHandle)
                            If Not ActiveActions.Contains(Entries(pick)) Then
                                ActiveActions.Add(Entries(pick))
                            End If
                        Loop
                    End If

                    ' The head of the queue is taken and removed, so each rebuild consumes the
                    ' next entry in the shuffled order.
                    Anchor2 = ActiveActions(0)
                    RemoveMarkerAt(ActiveActions, 0)
                End If
                LastAnchor = Anchor2
            End Sub
        End Class
    End Class
End Namespace
