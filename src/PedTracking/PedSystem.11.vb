' Keeps a crowd controller's target choice for one subject ped, inside a Crowds owner that
' supplies flags, id sets and a distance limit. UpdateCandidates recomputes the Candidate and
' Current pair on each call: a ped in a vehicle becomes Current with its vehicle as Candidate, far
' or failing targets are dropped, Anchor is the fallback and a nearby search can refill an empty
' slot. SelectTarget then reads that pair. IsTrackedEntity decides whether an entity is new,
' meaning it is neither already covered by Anchor, Entities or the owner's id sets nor an excluded
' player. Update stamps a last-seen time while either activity flag holds.
Imports GTA
Imports GTA.Math

Namespace PedTracking
Partial Public Class PedSystem

    Partial Public Class Crowds

        Partial Public Class CrowdController
            ''' <summary>
            ''' Stamped only when UpdateCandidates drops a candidate that fails ActionCheck while
            ''' _isActive is False.
            ''' </summary>
            Private _firstSeenTime As Date
            ''' <summary>
            ''' Refreshed by Update only while IsActive or IsActive2 is True.
            ''' </summary>
            Private _lastSeenTime As Date
            ''' <summary>
            ''' Copy of the argument last passed to UpdateCandidates, separate from the IsActive
            ''' property; while True it skips the range and ActionCheck drops.
            ''' </summary>
            Private _isActive As Boolean
            ''' <summary>
            ''' Stamped only by UpdateCandidates calls made with active True.
            ''' </summary>
            Private _lastCheckedTime As Date
            Private _entities As List(Of Entity)
            Private _lastTarget As Object
            Private _hasRun As Boolean

            ''' <summary>
            ''' Every field and property is first reset to a default, and owner and subject are
            ''' stored last.
            ''' </summary>
            Public Sub New(crowds As Crowds, target As Ped)
                Diagnostics2.Invoke(Diagnostics2.Hook1)
                Diagnostics2.Invoke(Diagnostics2.Hook2)
                _owner = Nothing
                Subject = Nothing
                _isActive = False
                Anchor = Nothing
                Entities = New List(Of Entity)()
                IsActive = False
                IsActive2 = False
                _entities = New List(Of Entity)()
                IsStarted = False
                Pedestrians = New List(Of Ped)()
                ' With all scales at 1.0, UpdateCandidates compares distances against exactly
                ' 200.0 until ReachScale or RangeScale change.
                TimeScale = 1.0
                SizeScale = 1.0
                ReachScale = 1.0
                RangeScale = 1.0
                IsLocked = False
                _lastTarget = Nothing
                _hasRun = False
                _owner = crowds
                Subject = target
            End Sub

            Public Sub Update()
                If IsActive OrElse IsActive2 Then
                    _lastSeenTime = Clock.Read(Clock.Source)
                End If
            End Sub

            ''' <summary>
            ''' With Current a live ped and Candidate its vehicle, passing False yields the ped and
            ''' passing True the vehicle; if Current no longer exists, Candidate is returned either
            ''' way.
            ''' </summary>
            Public Function SelectTarget(preferCandidate As Boolean) As Object
                If Not preferCandidate AndAlso EntityChecks.Test(CType(Current, Entity), EntityChecks.ExistsCheck) Then
                    Return Current
                End If
                Return Candidate
            End Function

            ''' <summary>
            ''' Returns True only for an entity that is not an excluded player, has no known
            ''' occupant and is not known itself; any exception gives False.
            ''' </summary>
            Public Function IsTrackedEntity(target As Entity) As Boolean
                Try
                    ' Under IsActive2 the owner's Slot19 flag makes the player character count as
                    ' not new.
                    If IsActive2 AndAlso Holder10.Read(_owner, Holder10.Holder10Slot19) AndAlso EntityComparer.AreEqual(target, ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), EntityComparer.Default) Then
                        Return False
                    End If

                    ' When neither flag is set, the Slot20 flag plays the same role.
                    If Not IsActive AndAlso Not IsActive2 AndAlso Holder10.Read(_owner, Holder10.Holder10Slot20) AndAlso EntityComparer.AreEqual(target, ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), EntityComparer.Default) Then
                        Return False
                    End If

                    ' For a vehicle, one known occupant makes the whole vehicle count as already
                    ' tracked.
                    If EntityChecks.Test(target, EntityChecks.IsVehicleOp) Then
                        For Each occupant As Ped In VehicleOccupants.Get(CType(target, Vehicle), VehicleOccupants.Default)
                            ' Known means equal to Anchor, or with a handle in Entities, in the
                            ' owner's _loadedIds under IsActive, or in _knownIds under IsActive2.
                            Dim isKnown As Boolean = EntityComparer.AreEqual(occupant, CType(Anchor, Entity), EntityComparer.Default) OrElse
                                EntityListHelper.ContainsHandle(Entities, EntityKeys.Read(occupant, EntityKeys.Handle), EntityListHelper.Default) OrElse
                                (IsActive AndAlso CType(_owner, Crowds)._loadedIds.Contains(EntityKeys.Read(occupant, EntityKeys.Handle))) OrElse
                                (IsActive2 AndAlso CType(_owner, Crowds)._knownIds.Contains(EntityKeys.Read(occupant, EntityKeys.Handle)))
                            If isKnown Then
                                Return False
                            End If
                        Next
                    End If

                    Dim isTracked As Boolean = EntityComparer.AreEqual(target, CType(Anchor, Entity), EntityComparer.Default) OrElse
                        EntityListHelper.ContainsHandle(Entities, EntityKeys.Read(target, EntityKeys.Handle), EntityListHelper.Default) OrElse
                        (IsActive AndAlso CType(_owner, Crowds)._loadedIds.Contains(EntityKeys.Read(target, EntityKeys.Handle))) OrElse
                        (IsActive2 AndAlso CType(_owner, Crowds)._knownIds.Contains(EntityKeys.Read(target, EntityKeys.Handle)))
                    If isTracked Then
                        Return False
                    End If

                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End Function

            ''' <summary>
            ''' The steps run in a fixed order, and each one reads the Candidate and Current left by
            ''' the step before it.
            ''' </summary>
            Public Sub UpdateCandidates(active As Boolean)
                Dim position As Vector3

                _isActive = active
                If _isActive Then
                    _lastCheckedTime = Clock.Read(Clock.Source)
                End If

                ' While IsActive holds, Anchor is reset to the player character on every call, so
                ' the fallback below follows the player.
                If IsActive Then
                    Anchor = ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character)
                End If

                ' A False result leaves the target pair untouched, although _isActive and Anchor
                ' have already been updated.
                If Not Holder43.Run(Me, Holder43.Holder43Slot01) Then
                    Return
                End If

                ' A ped inside an existing vehicle is split so that Current keeps the ped and
                ' Candidate becomes its vehicle.
                If EntityChecks.Test(CType(Candidate, Entity), EntityChecks.InVehicle) AndAlso EntityChecks.Test(EntityLookup.Get(CType(Candidate, Ped), EntityLookup.Vehicle), EntityChecks.ExistsCheck) Then
                    Current = Candidate
                    Candidate = EntityLookup.Get(CType(Candidate, Ped), EntityLookup.Vehicle)
                End If

                ' The scales stay only for a candidate at health 300 or more that passes
                ' InVehicle. With ReachScale 1.5 and health 500 the limit is 300.0; at health 250
                ' it falls back to 200.0.
                Dim candidateScale As Double = ReachScale
                Dim subjectScale As Double = RangeScale
                If EntityChecks.Test(CType(Candidate, Entity), EntityChecks.ExistsCheck) AndAlso (EntityKeys.Read(Candidate, EntityKeys.Health) < 300 OrElse Not EntityChecks.Test(CType(Candidate, Entity), EntityChecks.InVehicle)) Then
                    candidateScale = 1.0
                    subjectScale = 1.0
                End If

                Dim isOutOfRange As Boolean = False
                ' The candidate's distance from the Origin point is tested first, and the
                ' subject's is tested only if the candidate is within its limit.
                If Not _isActive AndAlso EntityChecks.Test(CType(Candidate, Entity), EntityChecks.ExistsCheck) Then
                    position = EntityPosition.Get(Candidate, EntityPosition.Position)
                    If VectorDistance.Measure(position, VectorFactory.Get(VectorFactory.Origin), VectorDistance.Default) > 200.0 * candidateScale Then
                        isOutOfRange = True
                    Else
                        position = EntityPosition.Get(Subject, EntityPosition.Position)
                        isOutOfRange = VectorDistance.Measure(position, VectorFactory.Get(VectorFactory.Origin), VectorDistance.Default) > 200.0 * subjectScale
                    End If
                End If

                If isOutOfRange Then
                    ' Under IsActive2, a pair in which either member is the player character
                    ' survives being out of range.
                    If Not IsActive2 OrElse (Not EntityComparer.AreEqual(CType(Candidate, Entity), ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), EntityComparer.Default) AndAlso Not EntityComparer.AreEqual(CType(Current, Entity), ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), EntityComparer.Default)) Then
                        Candidate = Nothing
                        Current = Nothing
                    End If
                End If

                ' An empty or vanished candidate falls back to Anchor, which may itself be
                ' Nothing.
                If Not EntityChecks.Test(CType(Candidate, Entity), EntityChecks.ExistsCheck) Then
                    Candidate = Anchor
                    Current = Nothing
                End If

                ' Skipped while _isActive is True, so candidates failing ActionCheck are kept
                ' during active updates.
                If EntityChecks.Test(CType(Candidate, Entity), EntityChecks.ExistsCheck) AndAlso Not ActionCheck.Test(Candidate, ActionCheck.Default) AndAlso Not _isActive Then
                    Candidate = Nothing
                    Current = Nothing
                    _firstSeenTime = Clock.Read(Clock.Source)
                End If

                ' Repeated because Anchor, set just above, may be a ped sitting in a vehicle.
                If EntityChecks.Test(CType(Candidate, Entity), EntityChecks.InVehicle) AndAlso EntityChecks.Test(EntityLookup.Get(CType(Candidate, Ped), EntityLookup.Vehicle), EntityChecks.ExistsCheck) Then
                    Current = Candidate
                    Candidate = EntityLookup.Get(CType(Candidate, Ped), EntityLookup.Vehicle)
                End If

                If Not IsActive AndAlso Not IsActive2 Then
                    If Not EntityChecks.Test(CType(Candidate, Entity), EntityChecks.ExistsCheck) Then
                        Current = Nothing
                        ' Two searches within 200.0 of Origin with the two flags swapped; the
                        ' second runs only if the first finds nothing.
                        Candidate = Holder44.Find(Me, VectorFactory.Get(VectorFactory.Origin), 200.0, True, False, Holder44.Holder44Slot01)
                        If Not EntityChecks.Test(CType(Candidate, Entity), EntityChecks.ExistsCheck) Then
                            Candidate = Holder44.Find(Me, VectorFactory.Get(VectorFactory.Origin), 200.0, False, True, Holder44.Holder44Slot01)
                        End If
                    End If

                    ' The player character is accepted only within the owner's _sequence distance
                    ' of Subject.
                    If EntityComparer.AreEqual(CType(Candidate, Entity), ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), EntityComparer.Default) Then
                        position = EntityPosition.Get(Subject, EntityPosition.Position)
                        If VectorDistance.Measure(position, EntityPosition.Get(Candidate, EntityPosition.Position), VectorDistance.Default) > CType(_owner, Crowds)._sequence Then
                            Candidate = Nothing
                            Current = Nothing
                        End If
                    End If
                End If

                ' Current must still sit in the Candidate vehicle. Otherwise the ped becomes
                ' Candidate again and Current is cleared.
                If EntityChecks.Test(CType(Candidate, Entity), EntityChecks.ExistsCheck) AndAlso EntityChecks.Test(CType(Current, Entity), EntityChecks.ExistsCheck) Then
                    If Not EntityComparer.AreEqual(EntityLookup.Get(CType(Current, Ped), EntityLookup.Vehicle), CType(Candidate, Entity), EntityComparer.Default) Then
                        Candidate = Current
                        Current = Nothing
                    End If
                End If

                ' This final exclusion uses the same flags as IsTrackedEntity, so the player
                ' character is not returned when those flags are set.
                If IsActive2 Then
                    If Holder10.Read(_owner, Holder10.Holder10Slot19) AndAlso EntityComparer.AreEqual(CType(Candidate, Entity), ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), EntityComparer.Default) Then
                        Candidate = Nothing
                    End If
                ElseIf Not IsActive Then
                    If Holder10.Read(_owner, Holder10.Holder10Slot20) AndAlso EntityComparer.AreEqual(CType(Candidate, Entity), ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), EntityComparer.Default) Then
                        Candidate = Nothing
                    End If
                End If
            End Sub

        End Class
    End Class
End Class
End Namespace
