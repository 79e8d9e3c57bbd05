' Picks one pedestrian as Candidate for the Subject on a throttled tick. UpdatePeds first forgets
' a remembered _lastTarget once more than 9 seconds have passed since _spawnTime, then returns
' False unless 1000 ms have passed since _firstSeenTime. An existing Candidate is dropped after a
' timeout, and may be remembered in _lastTarget so that later ticks skip it for a while. Otherwise
' Pedestrians is rebuilt around Anchor when IsActive is set, or around Subject when it is not.
' That list is then filtered against the owner's _teamIds, the remembered target and, in the
' Subject branch, the player, and its first entry after Holder48 becomes Candidate.
Namespace PedTracking
    Partial Public Class PedSystem
        Partial Public Class Crowds
            Partial Public Class CrowdController

                ''' <summary>
                ''' Returns False only when the one-second throttle skips the tick. Every other exit
                ''' returns True, including exits that leave Candidate unchanged or empty.
                ''' </summary>
                <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
                Friend Function UpdatePeds() As Boolean
                    Dim currentTime As DateTime
                    Dim elapsed As TimeSpan
                    Dim pedPosition As GTA.Math.Vector3
                    Dim releaseTarget As Boolean
                    Dim isIdle As Boolean
                    Dim lostCandidate As Boolean
                    Dim keepTarget As Boolean
                    Dim entities As List(Of GTA.Entity)
                    Dim freshPeds As List(Of GTA.Ped)
                    Dim nearbyPeds As List(Of GTA.Ped)
                    Dim preferredPeds As List(Of GTA.Ped)
                    Dim otherPeds As List(Of GTA.Ped)
                    Dim index As Integer
                    Dim isFar As Boolean
                    Dim addNearby As Boolean
                    Dim useNearby As Boolean
                    Dim refill As Boolean
                    Dim hasLastTarget As Boolean
                    Dim inTeam As Boolean
                    Dim isPlayer As Boolean
                    Dim candidateReady As Boolean
                    Dim distanceScale As Double
                    Dim radiusScale As Double
                    Dim isWeak As Boolean
                    Dim addPlayer As Boolean

                    ' Release the last target after a while
                    If _hasRun Then
                        ' _spawnTime is stamped only when a lost Candidate is remembered as
                        ' _lastTarget further down, so this measures how long that target has been
                        ' remembered.
                        currentTime = Clock.Read(Clock.NowGetter)
                        elapsed = TimeMath.Apply(currentTime, _spawnTime, TimeMath.SubtractCall)
                        ' The test is strict: 9.5 s since _spawnTime releases the target, while
                        ' exactly 9 s keeps it for another tick.
                        releaseTarget = TimeSpanMath.Apply(elapsed, TimeSpanMath.TotalSeconds) > 9
                    Else
                        ' With _hasRun False there is no remembered target to expire.
                        releaseTarget = False
                    End If

                    If releaseTarget Then
                        ' Both fields are cleared together because the later exclusion checks
                        ' require _hasRun and an existing _lastTarget.
                        _hasRun = False
                        _lastTarget = Nothing
                    End If

                    ' Run at most once a second
                    currentTime = Clock.Read(Clock.NowGetter)
                    ' _firstSeenTime serves as the last-run stamp for throttling and is
                    ' overwritten each time the throttle passes.
                    elapsed = TimeMath.Apply(currentTime, _firstSeenTime, TimeMath.SubtractCall)
                    ' For example, 999 ms since the last run returns False, with only the release
                    ' step above having changed state; 1000 ms goes on.
                    If TimeSpanMath.Apply(elapsed, TimeSpanMath.TotalMillisecondsSlot) < 1000 Then
                        Return False
                    End If

                    ' The stamp is set before any work, so the early True exits below still count
                    ' as a run for the throttle.
                    _firstSeenTime = Clock.Read(Clock.NowGetter)

                    ' Check the current candidate
                    If EntityChecks.Check(Candidate, EntityChecks.ExistsCheck) Then

                        ' The Candidate counts as idle only when four things hold: its Level key
                        ' is below 300, the length of Subject's velocity is under 3, more than
                        ' 10000 ms have passed since _lastSeenTime, and _isActive is off.
                        isIdle = False

                        If EntityKeys.Read(Candidate, EntityKeys.Level) < 300 Then
                            pedPosition = EntityPosition.Read(Subject, EntityPosition.Velocity)
                            If VectorDistance2.Apply(pedPosition, VectorDistance2.Length) < 3 Then
                                currentTime = Clock.Read(Clock.NowGetter)
                                elapsed = TimeMath.Apply(currentTime, _lastSeenTime, TimeMath.SubtractCall)
                                If TimeSpanMath.Apply(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 10000 AndAlso Not _isActive Then
                                    isIdle = True
                                End If
                            End If
                        End If

                        ' An idle Candidate is lost straight away, and any other only after 30000
                        ' ms since _lastSeenTime. So 12 s of idling loses it, but 12 s while
                        ' moving does not.
                        If isIdle Then
                            lostCandidate = True
                        Else
                            currentTime = Clock.Read(Clock.NowGetter)
                            elapsed = TimeMath.Apply(currentTime, _lastSeenTime, TimeMath.SubtractCall)
                            lostCandidate = TimeSpanMath.Apply(elapsed, TimeSpanMath.TotalMillisecondsSlot) > 30000
                        End If

                        If lostCandidate Then
                            ' Restamping _lastSeenTime here restarts both the 10 s and the 30 s
                            ' windows for whichever Candidate is chosen next.
                            _lastSeenTime = Clock.Read(Clock.NowGetter)
                            EntityFlags.Apply(Subject, EntityFlags.Flag)

                            ' With IsActive2 set, a lost Candidate is never remembered. Otherwise
                            ' it is remembered only when its Level key is below 1000.
                            If IsActive2 Then
                                keepTarget = False
                            Else
                                keepTarget = EntityKeys.Read(Candidate, EntityKeys.Level) < 1000
                            End If

                            If keepTarget Then
                                ' This starts the 9 s exclusion window that the start of the
                                ' method checks.
                                _lastTarget = Candidate
                                _spawnTime = Clock.Read(Clock.NowGetter)
                                _hasRun = True
                            End If

                            ' Candidate is cleared whether or not it was remembered, and IsStarted
                            ' is raised in both cases.
                            Candidate = Nothing
                            IsStarted = True
                        End If

                        ' With _isActive set, a live Candidate is kept and no rescan happens.
                        ' Without it, the scan still runs and may replace an existing Candidate.
                        If _isActive AndAlso EntityChecks.Check(Candidate, EntityChecks.ExistsCheck) Then
                            Return True
                        End If

                    End If

                    ' PedScan.Run gets the player's character and fixed arguments before each
                    ' rebuild. The entity list then read from Holder45 is passed to Holder46 with
                    ' a vector from VectorFactory.
                    PedScan.Run(ModelLookup.Read(GameWorld.Read(GameWorld.Player), ModelLookup.Character), 100, True, True, 100, -1, True, PedScan.Handler)

                    entities = Holder45.Read(Holder45.Holder45Slot01)
                    Holder46.Apply(entities, VectorFactory.Create(VectorFactory.Source), True, Holder46.Holder46Slot01)

                    ' IsActive chooses the centre of the search: Anchor in this branch, Subject in
                    ' the Else branch. Both branches end by taking the first remaining entry.
                    If IsActive Then

                        ' Peds around the anchor
                        If EntityChecks.Check(Anchor, EntityChecks.ExistsCheck) AndAlso Not DirectCast(_owner, Crowds)._loadedIds.Contains(EntityKeys.Read(Anchor, EntityKeys.Handle)) Then
                            ' Adding Anchor's handle to the owner's _loadedIds keeps the refill
                            ' scan below from picking Anchor up as a fresh ped.
                            DirectCast(_owner, Crowds)._loadedIds.Add(EntityKeys.Read(Anchor, EntityKeys.Handle))
                        End If

                        ClearPedList(Pedestrians)

                        freshPeds = New List(Of GTA.Ped)
                        nearbyPeds = New List(Of GTA.Ped)

                        ' freshPeds holds its own copy of the Holder47 result so it can be reused
                        ' if the Anchor filter empties Pedestrians.
                        freshPeds.AddRange(Holder47.Read(Me, Holder47.Holder47Slot01))
                        Pedestrians.AddRange(freshPeds)

                        ' Walking backwards keeps the indices not yet visited valid while entries
                        ' are removed.
                        For index = CountPeds(Pedestrians) - 1 To 0 Step -1
                            ' A ped that fails ActionCheck.Allowed is treated as far whatever its
                            ' distance. It is still saved in nearbyPeds when it is within 5 of
                            ' Anchor.
                            If Not ActionCheck.Check(Pedestrians(index), ActionCheck.Allowed) Then
                                isFar = True
                            Else
                                pedPosition = EntityPosition.Read(Pedestrians(index), EntityPosition.Position)
                                ' For example, a ped 60 from Anchor is removed. A ped 3 away that
                                ' failed ActionCheck is also removed, but it goes into nearbyPeds.
                                isFar = VectorDistance.Apply(pedPosition, EntityPosition.Read(Anchor, EntityPosition.Position), VectorDistance.DistanceTo) > 50
                            End If

                            If isFar Then
                                pedPosition = EntityPosition.Read(Pedestrians(index), EntityPosition.Position)
                                If VectorDistance.Apply(pedPosition, EntityPosition.Read(Anchor, EntityPosition.Position), VectorDistance.DistanceTo) < 5 Then
                                    nearbyPeds.Add(Pedestrians(index))
                                End If
                                RemovePedAt(Pedestrians, index)
                            End If
                        Next

                        ' If nothing survived the Anchor filter, the original list is retried
                        ' against Subject's position with the same 50 and 5 limits, and without
                        ' ActionCheck. A near ped joins nearbyPeds only if its handle is not
                        ' already there.
                        If Pedestrians.Count = 0 Then
                            Pedestrians.AddRange(freshPeds)

                            For index = CountPeds(Pedestrians) - 1 To 0 Step -1
                                pedPosition = EntityPosition.Read(Pedestrians(index), EntityPosition.Position)
                                If VectorDistance.Apply(pedPosition, EntityPosition.Read(Subject, EntityPosition.Position), VectorDistance.DistanceTo) > 50 Then
                                    pedPosition = EntityPosition.Read(Pedestrians(index), EntityPosition.Position)
                                    If VectorDistance.Apply(pedPosition, EntityPosition.Read(Subject, EntityPosition.Position), VectorDistance.DistanceTo) >= 5 Then
                                        addNearby = False
                                    Else
                                        addNearby = Not ListContainsWith.Check(nearbyPeds, EntityKeys.Read(Pedestrians(index), EntityKeys.Handle), ListContainsWith.ByHandle)
                                    End If

                                    If addNearby Then
                                        nearbyPeds.Add(Pedestrians(index))
                                    End If
                                    RemovePedAt(Pedestrians, index)
                                End If
                            Next
                        End If

                        ' nearbyPeds is a fallback only, used when both passes leave Pedestrians
                        ' empty.
                        If CountPeds(Pedestrians) = 0 Then
                            useNearby = CountPeds(nearbyPeds) > 0
                        Else
                            useNearby = False
                        End If

                        If useNearby Then
                            Pedestrians.AddRange(nearbyPeds)
                        End If

                        ' IsLocked blocks the world refill for this tick only, since it is reset
                        ' to False right after, whatever path ran.
                        If Pedestrians.Count = 0 Then
                            refill = Not IsLocked
                        Else
                            refill = False
                        End If

                        If refill Then
                            freshPeds.Clear()

                            For Each entity As GTA.Entity In Holder45.Read(Holder45.Holder45Slot01)
                                ' A refill entry must exist, be alive, pass ActionCheck.Allowed
                                ' and have a handle that is not in _loadedIds.
                                If EntityChecks.Check(entity, EntityChecks.ExistsCheck) AndAlso EntityChecks.Check(entity, EntityChecks.IsAlive) AndAlso ActionCheck.Check(entity, ActionCheck.Allowed) AndAlso Not DirectCast(_owner, Crowds)._loadedIds.Contains(EntityKeys.Read(entity, EntityKeys.Handle)) Then
                                    freshPeds.Add(entity)
                                End If
                            Next

                            ' Peds that relate to Anchor through EntityComparer.Relates are taken
                            ' first. Peds related to Subject are used only when none relate to
                            ' Anchor.
                            For Each ped As GTA.Ped In freshPeds
                                If EntityComparer.Compare(Anchor, ped, EntityComparer.Relates) Then
                                    Pedestrians.Add(ped)
                                End If
                            Next

                            If CountPeds(Pedestrians) = 0 Then
                                For Each ped As GTA.Ped In freshPeds
                                    If EntityComparer.Compare(Subject, ped, EntityComparer.Relates) Then
                                        Pedestrians.Add(ped)
                                    End If
                                Next
                            End If
                        End If

                        IsLocked = False

                        ' With no peds left, Candidate is not replaced, but True is still
                        ' returned.
                        If Not (CountPeds(Pedestrians) > 0) Then
                            Return True
                        End If

                        preferredPeds = New List(Of GTA.Ped)
                        otherPeds = New List(Of GTA.Ped)

                        ' Preferred peds are used only when every ped is preferred. A single
                        ' non-preferred ped makes the non-preferred group the whole list: three
                        ' preferred plus one other leaves just that one.
                        For Each ped As GTA.Ped In Pedestrians
                            If EntityFilter.Apply(Me, ped, EntityFilter.Preferred) Then
                                preferredPeds.Add(ped)
                            Else
                                otherPeds.Add(ped)
                            End If
                        Next

                        ClearPedList(Pedestrians)

                        If otherPeds.Count = 0 Then
                            Pedestrians.AddRange(preferredPeds)
                        Else
                            Pedestrians.AddRange(otherPeds)
                        End If

                        ' The remembered target is excluded only while its 9 s window is open and
                        ' it still exists, so the same ped is not picked again straight away.
                        If _hasRun AndAlso EntityChecks.Check(_lastTarget, EntityChecks.ExistsCheck) Then
                            hasLastTarget = ListContainsWith.Check(Pedestrians, EntityKeys.Read(_lastTarget, EntityKeys.Handle), ListContainsWith.ByHandle)
                        Else
                            hasLastTarget = False
                        End If

                        If hasLastTarget Then
                            For index = CountPeds(Pedestrians) - 1 To 0 Step -1
                                If EntityComparer.Compare(Pedestrians(index), _lastTarget, EntityComparer.Matches) Then
                                    RemovePedAt(Pedestrians, index)
                                End If
                            Next
                        End If

                        ' Peds whose handle is in the owner's _teamIds are dropped. An exception
                        ' on one entry is caught, and the loop goes on with the rest.
                        For index = Pedestrians.Count - 1 To 0 Step -1
                            Try
                                inTeam = EntityChecks.Check(Pedestrians(index), EntityChecks.ExistsCheck) AndAlso DirectCast(_owner, Crowds)._teamIds.Contains(EntityKeys.Read(Pedestrians(index), EntityKeys.Handle))
                                If inTeam Then
                                    Pedestrians.RemoveAt(index)
                                End If
                            Catch ex As Exception
                            End Try
                        Next

                        ' After the filters the list may be empty, so Candidate changes only when
                        ' something is left.
                        If CountPeds(Pedestrians) > 0 Then
                            ' Holder48 gets the list, Anchor's position and True. Whatever order
                            ' it leaves, the entry at index 0 becomes Candidate.
                            Holder48.Apply(Pedestrians, EntityPosition.Read(Anchor, EntityPosition.Position), True, Holder48.Holder48Slot01)
                            Candidate = Pedestrians(0)

                            ' ForceApplier.Apply runs only when the Holder49 value read through
                            ' TextStyle converts to True and the new Candidate exists and is
                            ' alive. It gets Subject's bone from BoneLookup, Candidate and 20000.
                            If BoolHelper.Convert(TextStyle.Read(Holder49.Read(Me, Holder49.Holder49Slot01), TextStyle.Style), BoolHelper.Converter) AndAlso EntityChecks.Check(Candidate, EntityChecks.ExistsCheck) Then
                                candidateReady = EntityChecks.Check(Candidate, EntityChecks.IsAlive)
                            Else
                                candidateReady = False
                            End If

                            If BoolHelper.Convert(candidateReady, BoolHelper.Converter) Then
                                ForceApplier.Apply(BoneLookup.Read(Subject, BoneLookup.Bone), Candidate, 20000, ForceApplier.Handler)
                            End If
                        End If

                        Return True

                    Else

                        ' Peds around the subject
                        ClearPedList(Pedestrians)

                        freshPeds = New List(Of GTA.Ped)
                        nearbyPeds = New List(Of GTA.Ped)

                        freshPeds.AddRange(Holder47.Read(Me, Holder47.Holder47Slot01))
                        Pedestrians.AddRange(freshPeds)
                        ' In this branch the player's character joins the scan result and competes
                        ' like any other ped, unless the distance filter or the settings checks
                        ' below remove it.
                        Pedestrians.Add(ModelLookup.Read(GameWorld.Read(GameWorld.Player), ModelLookup.Character))

                        For index = Pedestrians.Count - 1 To 0 Step -1
                            ' The 50 and 5 limits are scaled per ped by TimeScale and SizeScale.
                            ' An existing ped whose Value key is below 300, or that is not alive,
                            ' uses scale 1 instead, and a missing ped keeps the scales. With
                            ' TimeScale 2, a healthy ped is kept up to 100 away but a weak one
                            ' only up to 50.
                            distanceScale = TimeScale
                            radiusScale = SizeScale

                            If EntityChecks.Check(Pedestrians(index), EntityChecks.ExistsCheck) Then
                                If EntityKeys.Read(Pedestrians(index), EntityKeys.Value) >= 300 Then
                                    isWeak = Not EntityChecks.Check(Pedestrians(index), EntityChecks.IsAlive)
                                Else
                                    isWeak = True
                                End If
                            Else
                                isWeak = False
                            End If

                            If isWeak Then
                                distanceScale = 1
                                radiusScale = 1
                            End If

                            pedPosition = EntityPosition.Read(Pedestrians(index), EntityPosition.Position)
                            If VectorDistance.Apply(pedPosition, EntityPosition.Read(Subject, EntityPosition.Position), VectorDistance.DistanceTo) > 50 * distanceScale Then
                                pedPosition = EntityPosition.Read(Pedestrians(index), EntityPosition.Position)
                                ' A removed ped closer than 5 times radiusScale still goes into
                                ' the nearbyPeds fallback.
                                If VectorDistance.Apply(pedPosition, EntityPosition.Read(Subject, EntityPosition.Position), VectorDistance.DistanceTo) < 5 * radiusScale Then
                                    nearbyPeds.Add(Pedestrians(index))
                                End If
                                Pedestrians.RemoveAt(index)
                            End If
                        Next

                        ' The fallback is used only when the distance filter removed every entry.
                        If CountPeds(Pedestrians) = 0 AndAlso nearbyPeds.Count > 0 Then
                            Pedestrians.AddRange(nearbyPeds)
                        End If

                        ' With IsActive2 set and no peds at all, the player's character is added
                        ' back if it passes ActionCheck.Allowed.
                        If IsActive2 AndAlso CountPeds(Pedestrians) = 0 AndAlso nearbyPeds.Count = 0 Then
                            addPlayer = ActionCheck.Check(ModelLookup.Read(GameWorld.Read(GameWorld.Player), ModelLookup.Character), ActionCheck.Allowed)
                        Else
                            addPlayer = False
                        End If

                        If addPlayer Then
                            Pedestrians.Add(ModelLookup.Read(GameWorld.Read(GameWorld.Player), ModelLookup.Character))
                        End If

                        ' This refill checks the owner's _knownIds rather than _loadedIds and
                        ' keeps only peds related to Subject. IsLocked is not consulted in this
                        ' branch.
                        If Pedestrians.Count = 0 Then
                            freshPeds.Clear()

                            For Each entity As GTA.Entity In Holder45.Read(Holder45.Holder45Slot01)
                                If EntityChecks.Check(entity, EntityChecks.ExistsCheck) AndAlso EntityChecks.Check(entity, EntityChecks.IsAlive) AndAlso ActionCheck.Check(entity, ActionCheck.Allowed) AndAlso Not DirectCast(_owner, Crowds)._knownIds.Contains(EntityKeys.Read(entity, EntityKeys.Handle)) Then
                                    freshPeds.Add(entity)
                                End If
                            Next

                            For Each ped As GTA.Ped In freshPeds
                                If EntityComparer.Compare(Subject, ped, EntityComparer.Relates) Then
                                    Pedestrians.Add(ped)
                                End If
                            Next
                        End If

                        If Not (CountPeds(Pedestrians) > 0) Then
                            Return True
                        End If

                        preferredPeds = New List(Of GTA.Ped)
                        otherPeds = New List(Of GTA.Ped)

                        ' The preferred split works as in the Anchor branch: any non-preferred ped
                        ' makes the preferred ones drop out.
                        For Each ped As GTA.Ped In Pedestrians
                            If EntityFilter.Apply(Me, ped, EntityFilter.Preferred) Then
                                preferredPeds.Add(ped)
                            Else
                                otherPeds.Add(ped)
                            End If
                        Next

                        Pedestrians.Clear()

                        If otherPeds.Count = 0 Then
                            Pedestrians.AddRange(preferredPeds)
                        Else
                            Pedestrians.AddRange(otherPeds)
                        End If

                        ' Player removal depends on owner settings read through Holder10. Slot 19
                        ' applies when IsActive2 is set, and slot 20 when neither IsActive2 nor
                        ' IsActive is set.
                        If IsActive2 Then
                            If BoolHelper.Convert(Holder10.Read(_owner, Holder10.Holder10Slot19), BoolHelper.Converter) Then
                                For index = CountPeds(Pedestrians) - 1 To 0 Step -1
                                    Try
                                        isPlayer = EntityComparer.Compare(Pedestrians(index), ModelLookup.Read(GameWorld.Read(GameWorld.Player), ModelLookup.Character), EntityComparer.Matches)
                                        If isPlayer Then
                                            RemovePedAt(Pedestrians, index)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Next
                            End If
                        ElseIf Not IsActive Then
                            If BoolHelper.Convert(Holder10.Read(_owner, Holder10.Holder10Slot20), BoolHelper.Converter) Then
                                For index = Pedestrians.Count - 1 To 0 Step -1
                                    Try
                                        isPlayer = EntityComparer.Compare(Pedestrians(index), ModelLookup.Read(GameWorld.Read(GameWorld.Player), ModelLookup.Character), EntityComparer.Matches)
                                        If isPlayer Then
                                            RemovePedAt(Pedestrians, index)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Next
                            End If
                        End If

                        ' The remembered target is excluded here under the same 9 s rule as in the
                        ' Anchor branch.
                        If _hasRun AndAlso EntityChecks.Check(_lastTarget, EntityChecks.ExistsCheck) Then
                            hasLastTarget = ListContainsWith.Check(Pedestrians, EntityKeys.Read(_lastTarget, EntityKeys.Handle), ListContainsWith.ByHandle)
                        Else
                            hasLastTarget = False
                        End If

                        If hasLastTarget Then
                            For index = CountPeds(Pedestrians) - 1 To 0 Step -1
                                If EntityComparer.Compare(Pedestrians(index), _lastTarget, EntityComparer.Matches) Then
                                    RemovePedAt(Pedestrians, index)
                                End If
                            Next
                        End If

                        ' Team members are dropped by handle, and an exception on one entry is
                        ' caught so the loop goes on.
                        For index = CountPeds(Pedestrians) - 1 To 0 Step -1
                            Try
                                inTeam = EntityChecks.Check(Pedestrians(index), EntityChecks.ExistsCheck) AndAlso DirectCast(_owner, Crowds)._teamIds.Contains(EntityKeys.Read(Pedestrians(index), EntityKeys.Handle))
                                If inTeam Then
                                    RemovePedAt(Pedestrians, index)
                                End If
                            Catch ex As Exception
                            End Try
                        Next

                        ' The filters above can empty a list that passed the earlier count check,
                        ' so it is checked again before Pedestrians(0) is read.
                        If Not (CountPeds(Pedestrians) > 0) Then
                            Return True
                        End If

                        ' Holder48 gets Subject's position here instead of Anchor's, and the entry
                        ' at index 0 becomes Candidate.
                        Holder48.Apply(Pedestrians, EntityPosition.Read(Subject, EntityPosition.Position), True, Holder48.Holder48Slot01)
                        Candidate = Pedestrians(0)

                        If BoolHelper.Convert(TextStyle.Read(Holder49.Read(Me, Holder49.Holder49Slot01), TextStyle.Style), BoolHelper.Converter) AndAlso EntityChecks.Check(Candidate, EntityChecks.ExistsCheck) Then
                            candidateReady = EntityChecks.Check(Candidate, EntityChecks.IsAlive)
                        Else
                            candidateReady = False
                        End If

                        ' The ForceApplier call here follows the same conditions as in the Anchor
                        ' branch.
                        If BoolHelper.Convert(candidateReady, BoolHelper.Converter) Then
                            ForceApplier.Apply(BoneLookup.Read(Subject, BoneLookup.Bone), Candidate, 20000, ForceApplier.Handler)
                        End If

                        Return True

                    End If

                End Function

            End Class
        End Class
    End Class
End Namespace
