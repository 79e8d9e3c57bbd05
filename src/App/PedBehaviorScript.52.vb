' Runs a timed state machine for a pedestrian context and keeps its action lists. RunStateMachine
' moves through guard checks, an arming step that records StartTime7, and a step that fires once
' more than 200 ms have passed. UpdateTimers sets _isInitialized, which the state machine reads.
' The assignment methods keep Assignments, and SelectFirstVehicle and RefreshSelection draw from a
' shuffled ResetActions queue.
Imports GTA

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class PedContext

        Public Sub RunStateMachine(ByVal isManual As Boolean, ByVal isSilent As Boolean)
            Dim currentTime As DateTime
            Dim elapsed As TimeSpan

            ' Once _isOwned is set by the prompt branch below, every later call stops here. No
            ' shown code clears it.
            If _isOwned Then
                Return
            End If

            ' The context counts as idle when the ready check passes, no block condition holds,
            ' the busy call returns False and nothing is cancelled; the machine does nothing while
            ' idle.
            If ActionRunner.Check(Me, ActionRunner.ReadyCheck) AndAlso Not ConditionChecker2.Evaluate(Me, ConditionChecker2.BlockCondition) AndAlso Not ScriptInvoker2.Invoke(Me, True, ScriptInvoker2.BusyCall) AndAlso Not IsCancelled Then
                Return
            End If

            If IsEnabled Then
                Return
            End If

            ' When UpdateTimers has set _isInitialized, the machine is only armed and nothing else
            ' runs.
            If _isInitialized Then
                IsHeliMode = True
                Return
            End If

            Dim expired As Boolean = False
            ' The expiry test only applies once the machine is armed. StartTime7 holds the moment
            ' of arming.
            If IsHeliMode Then
                currentTime = ClockHelper.ReadTime(ClockHelper.TimeReader)
                elapsed = TimeMath.Subtract(currentTime, StartTime7, TimeMath.Subtraction)
                expired = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.MillisecondsReader) > 200
            End If

            ' If the window has passed and a zone or map key is active, a prompt is shown and the
            ' context becomes owned. Disarming means a later call would have to start again.
            If expired Then
                Dim handled As Boolean = False
                If ActionRunner.Check(ZoneKey, ActionRunner.KeyCheck) Then
                    PromptApi.Show(ZoneKey, PromptApi.ZonePrompt)
                    handled = True
                ElseIf ActionCheck.Test(MapKey, ActionCheck.MapTest) Then
                    PromptApi.Show(MapKey, PromptApi.MapPrompt)
                    handled = True
                End If
                If handled Then
                    _isOwned = True
                    IsHeliMode = False
                    Return
                End If
            End If

            ' Disarms when the ped is gone on an automatic call while Data still tests true and no
            ' key or hold condition keeps the context alive.
            If Not EntityChecker.Exists(PedResolver.GetPed(Me, PedResolver.PedReader), EntityChecker.ExistsCheck) AndAlso Not isManual AndAlso ActionCheck.Test(Data, ActionCheck.DataTest) AndAlso Not ActionRunner.Check(ZoneKey, ActionRunner.KeyCheck) AndAlso Not ActionCheck.Test(MapKey, ActionCheck.MapTest) AndAlso Not ConditionChecker2.Evaluate(Me, ConditionChecker2.HoldCondition) Then
                IsHeliMode = False
                Return
            End If

            ' The first call that gets this far only arms the machine and stamps the start time.
            ' Firing always needs a later call.
            If Not IsHeliMode Then
                IsHeliMode = True
                IsRunning2 = IsActive2
                StartTime7 = ClockHelper.ReadTime(ClockHelper.TimeReader)
                Return
            End If

            ' Manual calls can arm the machine but never fire it.
            If isManual Then
                Return
            End If

            currentTime = ClockHelper.ReadTime(ClockHelper.TimeReader)
            elapsed = TimeMath.Subtract(currentTime, StartTime7, TimeMath.Subtraction)
            ' Example: armed at 1000 ms and called at 1150 ms gives 150, which is not above 200,
            ' so nothing happens. A call at 1250 ms gives 250 and goes on, if Data still tests
            ' true.
            If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.MillisecondsReader) <= 200 OrElse Not ActionCheck.Test(Data, ActionCheck.DataTest) Then
                Return
            End If

            ScriptBinder.Attach(Me, ScriptBinder.Attachment)
            ' Is compares references, so Anchor2 must be the same object as _gloveSlot or _keyB,
            ' not just an equal one.
            _isMatched = Anchor2 Is _gloveSlot OrElse Anchor2 Is _keyB

            ' The match result picks the text pair and the ratio range. Both ranges are 0.08 wide.
            If Not _isMatched Then
                SecondaryText = TextTable.GetText(48034, TextTable.Entries)
                PrimaryText = TextTable.GetText(13128, TextTable.Entries)
                _startRatio = 0.0411534279584885
                _endRatio = 0.0811534279584885
            Else
                SecondaryText = TextTable.GetText(54692, TextTable.Entries)
                PrimaryText = TextTable.GetText(14876, TextTable.Entries)
                _startRatio = 0.105996758937836
                _endRatio = 0.185996758937836
            End If

            AlertSystem.Raise(Me, True, AlertSystem.StateAlert)

            ' The effect plays at the ped's position when the ped exists. Otherwise, if the
            ' context is active, it plays with the default vector.
            If EntityChecker.Exists(PedResolver.GetPed(Me, PedResolver.PedReader), EntityChecker.ExistsCheck) Then
                PedEffects.Play(Me, PositionReader.GetPosition(PedResolver.GetPed(Me, PedResolver.PedReader), PositionReader.PositionGetter), False, 1.0, PedEffects.AtPosition)
            ElseIf IsActive Then
                PedEffects.Play(Me, VectorFactory.Create(VectorFactory.DefaultVector), False, 1.0, PedEffects.AtCenter)
            End If
        End Sub

        ''' <summary>
        ''' Returns whether LastAnchor meets the anchor condition. When flag is True it also sets
        ''' IsLocked to the opposite of that result. A missing anchor gives False and changes
        ''' nothing.
        ''' </summary>
        Public Function ApplyFlag(ByVal flag As Boolean) As Boolean
            If LastAnchor Is Nothing Then
                Return False
            End If

            If ConditionChecker2.Evaluate(LastAnchor, ConditionChecker2.AnchorCondition) Then
                If flag Then
                    DirectCast(LastAnchor, StateBase).IsLocked = False
                End If
                Return True
            End If

            If flag Then
                DirectCast(LastAnchor, StateBase).IsLocked = True
            End If
            Return False
        End Function

        Public Function CanRelease() As Boolean
            If LastAnchor IsNot Nothing AndAlso StateQuery.Query(LastAnchor, StateQuery.ReleaseQuery) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Timestamps are only taken while the context is active and the ready check fails. The two
        ''' flags pick which timer and marker get set.
        ''' </summary>
        Public Sub UpdateTimers(ByVal updateStart As Boolean, ByVal updateCheck As Boolean)
            If IsActive AndAlso Not ActionRunner.Check(Me, ActionRunner.ReadyCheck) Then
                If updateStart Then
                    _lastUpdate = ClockHelper.ReadTime(ClockHelper.TimeReader)
                    _isInitialized = True
                End If
                If updateCheck Then
                    _lastCheck2 = ClockHelper.ReadTime(ClockHelper.TimeReader)
                    KnockedDown = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' The target is only added if it exists. Nothing stops duplicates, so one target can have
        ''' several entries.
        ''' </summary>
        Public Function AddAssignment(ByVal target As Entity, ByVal state As StateBase) As Boolean
            If EntityChecker.Exists(target, EntityChecker.ExistsCheck) Then
                Dim entry As New ActionQueueEntry()
                entry.FirstTarget = target
                entry.SecondTarget = state
                Assignments.Add(entry)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Returns the first entry whose FirstTarget matches, or Nothing when the target does not
        ''' exist or has no entry.
        ''' </summary>
        Public Function FindAssignment(ByVal target As Entity) As ActionQueueEntry
            If EntityChecker.Exists(target, EntityChecker.ExistsCheck) Then
                For Each entry As ActionQueueEntry In Assignments
                    If EntityComparer.AreSame(DirectCast(entry.FirstTarget, Entity), target, EntityComparer.SameCheck) Then
                        Return entry
                    End If
                Next
            End If
            Return Nothing
        End Function

        Public Function HasAssignment(ByVal target As Entity) As Boolean
            Return FindAssignment(target) IsNot Nothing
        End Function

        Friend Sub CopyAssignments()
            ' Copies first and only then passes Assignments to ClearWaypoints, so Snapshot holds
            ' the entries from before that call.
            Snapshot.AddRange(Assignments)
            ClearWaypoints(Assignments)
        End Sub

        ''' <summary>
        ''' Takes the head of ResetActions as LastAnchor and removes it, so ResetActions must hold
        ''' at least one entry.
        ''' </summary>
        Friend Sub SelectFirstVehicle()
            PromptApi.Show(Me, PromptApi.SelectPrompt)
            LastAnchor = ResetActions(0)
            RemoveMarkerAt(ResetActions, 0)
        End Sub

        Friend Sub RefreshSelection()
            ' The list is only rebuilt once ResetActions has been used up.
            If GetMarkerCount(ResetActions) = 0 Then
                ExitActions.Clear()

                For Each item As StateBase In Candidates
                    If Not ExitActions.Contains(item) AndAlso item.DescriptionText Then
                        ExitActions.Add(item)
                    End If
                Next

                ' Walks backwards so RemoveAt does not shift entries that have not been visited
                ' yet. Entries with Index -1 are always kept.
                For i As Integer = GetMarkerCount(ExitActions) - 1 To 0 Step -1
                    If ExitActions(i).Index = -1 Then
                        Continue For
                    End If
                    If EntityLookup.Find(Handle, ExitActions(i).Index, EntityLookup.IndexFinder) Is Nothing OrElse Not EntityLookup.Find(Handle, ExitActions(i).Index, EntityLookup.IndexFinder).IsAvailable Then
                        If ResetActions.Contains(ExitActions(i)) Then
                            ResetActions.Remove(ExitActions(i))
                        End If
                        ExitActions.RemoveAt(i)
                    End If
                Next

                ' Falls back to Candidate so the shuffle below has at least one entry to draw.
                If GetMarkerCount(ExitActions) = 0 Then
                    ExitActions.Add(DirectCast(Candidate, StateBase))
                End If

                ' Draws random positions and keeps only entries not yet taken, so ResetActions
                ' ends up as a shuffled copy of ExitActions. For example, three entries stop the
                ' loop after the third distinct pick. The loop only ends if every position can be
                ' drawn.
                While GetMarkerCount(ResetActions) < GetMarkerCount(ExitActions)
                    Dim pick As Short = CShort(RandomPicker.NextInRange(PedBehaviorScript.ChannelHandle, 0, ExitActions.Count, RandomPicker.RangePick))
                    If Not ResetActions.Contains(ExitActions(pick)) Then
                        ResetActions.Add(ExitActions(pick))
                    End If
                End While
            End If
        End Sub
    End Class
End Class
End Namespace
