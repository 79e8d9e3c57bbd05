' Selects, runs and ends the special attacks of one AI ped. BuildAttackList fills SpecialAttacks,
' only while it is empty, with a random order of the attacks that pass the dispatcher, and Reset
' empties it so the next build starts over. ChooseAttack takes the head of that list, stamps
' _meleeTimestamp and draws _hitCount, Armor and a Range that depends on the value read back from
' the context. UpdateState is then called repeatedly: it measures time since _meleeTimestamp
' against _hitCount and Accuracy against Armor, and moves Aim from 1 to 2 to 0 with _moodStart,
' _cooldown and _lastHitTime2 as clocks. Rank, raised when a cooldown ends, feeds back into
' ChooseAttack.
Imports GTA

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class AttackState
            ' The Shared slot that the state machine of RunBehaviorTick tests between its states, as
            ' the other state classes do with HasNoInstance/GetInstance; nothing sets it.
            Private Shared _activeInstance As Object

            Friend Shared Function CanContinue() As Boolean
                Return _activeInstance Is Nothing
            End Function

            Friend Shared Function GetState() As AttackState
                ' A slot holding Nothing gives Nothing; an object of another type throws
                ' InvalidCastException.
                Return DirectCast(_activeInstance, AttackState)
            End Function

            Friend Shared Function CountAttacks(pList As Object) As Integer
                ' pList must really be a List(Of TSpecialAttack): another type throws
                ' InvalidCastException, and Nothing throws NullReferenceException on Count.
                Return DirectCast(pList, List(Of TSpecialAttack)).Count
            End Function

            ''' <summary>
            ''' True when a capsule cast of the given radius from the AI ped to the target, both ends
            ''' raised by height, hits something before the target (or the target itself when
            ''' countTarget is set).
            ''' </summary>
            Friend Function IsOccluded(target As Entity, radius As Double, options As IntersectOptions, height As Double, countTarget As Boolean) As Boolean
                ' The casting ped is the context's Target, not the target parameter; it is also
                ' passed as the entity the cast ignores, so it cannot occlude itself.
                Dim actor As Entity = CType(Context, PedContext).Target
                Dim lift As New GTA.Math.Vector3(0, 0, CSng(height))
                Dim hit As RaycastResult = World.RaycastCapsule(actor.Position + lift, target.Position + lift, CSng(radius), options, actor)
                If Not hit.DitHitAnything Then Return False
                ' A hit with no entity, as on world geometry, or on any entity other than target
                ' counts as occluded; a hit on target itself counts only when countTarget is True.
                Return countTarget OrElse hit.HitEntity Is Nothing OrElse hit.HitEntity.Handle <> target.Handle
            End Function

            ''' <summary>
            ''' Gives a stuck AI a way out: its Destination becomes an offset 2 units up and 3 units
            ''' to a random side, which UpdateTracking then adds to its position.
            ''' </summary>
            Friend Shared Sub MarkStuck(context As Object)
                Dim side As GTA.Math.Vector3 = GTA.Math.Vector3.RandomXY()
                ' Example: side (1, 0, 0) gives Destination (3, 0, 2).
                DirectCast(context, PedContext).Destination = side * 3.0F + New GTA.Math.Vector3(0, 0, 2.0F)
            End Sub

            ''' <summary>Moves the entity to the position; its velocity is kept only when asked.</summary>
            Friend Shared Sub PushEntity(entity As Entity, position As GTA.Math.Vector3, keepVelocity As Boolean)
                entity.Position = position
                ' Velocity is cleared after the move, so the entity stays at the new position
                ' instead of carrying its old speed.
                If Not keepVelocity Then entity.Velocity = GTA.Math.Vector3.Zero
            End Sub


            ''' <summary>
            ''' Does nothing while SpecialAttacks still holds entries, so one build lasts until
            ''' ChooseAttack has consumed every entry or Reset clears the list.
            ''' </summary>
            Friend Sub BuildAttackList()
                If SpecialAttacks.Count <= 0 Then
                    Dim available As New List(Of TSpecialAttack)

                    AttackDispatcher.Dispatch(Me, TSpecialAttack.ai_melee, available, AttackDispatcher.Handler)
                    AttackDispatcher.Dispatch(Me, TSpecialAttack.melee_upperTakeDownGroundPunch, available, AttackDispatcher.Handler)
                    AttackDispatcher.Dispatch(Me, TSpecialAttack.melee_upperTakeDown, available, AttackDispatcher.Handler)
                    AttackDispatcher.Dispatch(Me, TSpecialAttack.heartRipOff, available, AttackDispatcher.Handler)
                    AttackDispatcher.Dispatch(Me, TSpecialAttack.headRipOff, available, AttackDispatcher.Handler)

                    ' Fallback when none of the five fixed attacks got in: every entry of every
                    ' group in the profile from Context.Handle is tried, its AttackId turned into
                    ' the enum through an Integer.
                    If available.Count = 0 Then
                        For Each group As Global.Game.Animation.AttackProfile.AttackGroup In CType(CType(Context, PedContext).Handle, Global.Game.Animation.AttackProfile).Groups
                            For Each entry As Global.Game.Animation.AttackProfile.AttackEntry In group.Entries
                                AttackDispatcher.Dispatch(Me, CType(CInt(entry.AttackId), TSpecialAttack), available, AttackDispatcher.Handler)
                            Next
                        Next
                    End If

                    If available.Count > 0 Then
                        ' Duplicates are removed first because the loop below stops only when
                        ' SpecialAttacks, which takes each attack once, reaches available.Count; a
                        ' repeated entry would make that count unreachable and the loop would
                        ' never end.
                        available = New List(Of TSpecialAttack)(New HashSet(Of TSpecialAttack)(available))
                        Do While SpecialAttacks.Count <> available.Count AndAlso available.Count > 0
                            ' Draws already taken are skipped, so the loop repeats until each
                            ' distinct attack has been drawn once, and SpecialAttacks ends up as a
                            ' random ordering of them. Example: available {A, B}, draws A, A, B
                            ' give [A, B].
                            Dim index As Integer = ArrayHelper.NextValue(PedBehaviorScript.ChannelHandle, 0, available.Count, ArrayHelper.Handler)
                            If Not SpecialAttacks.Contains(available(index)) Then
                                SpecialAttacks.Add(available(index))
                            End If
                        Loop
                    End If
                End If
            End Sub

            Public Sub Reset()
                EntityMarker.Mark(Context, EntityMarker.Handler)
                ' After this, the next BuildAttackList call rebuilds the list.
                SpecialAttacks.Clear()
                FrameDelay.Wait(Me, 0, FrameDelay.Handler)
            End Sub

            Friend Sub ChooseAttack(ByVal distance As Double)
                _meleeTimestamp = Clock.GetNow(Clock.Handler)

                ' At distance 100 or more only _meleeTimestamp changes; with an empty list the
                ' method stops after writing 0, leaving Accuracy, _hitCount, Armor and Range from
                ' the previous attack.
                If distance < 100 Then
                    PromptApi.Run(Me, PromptApi.Handler)
                    ValueWriter.Write(Context, 0, ValueWriter.Handler)

                    If SpecialAttacks.Count = 0 Then Return

                    ' Accuracy restarts at 0 for each chosen attack because UpdateState compares
                    ' it against the new Armor.
                    Accuracy = 0
                    _hitCount = CShort(ArrayHelper.NextValue(PedBehaviorScript.ChannelHandle, 5000, 10000, ArrayHelper.Handler))
                    Dim attack As TSpecialAttack = SpecialAttacks(0)
                    ' The list is consumed from the front, so N built attacks allow N choices
                    ' before ChooseAttack returns early.
                    SpecialAttacks.RemoveAt(0)
                    ValueWriter.Write(Context, attack, ValueWriter.Handler)

                    ' Rank grows by one each time UpdateState's cooldown branch finishes; once it
                    ' passes 3, for example on the fourth finish, it restarts at 0 and, when the
                    ' profile has flag 100, the attack is replaced by ai_melee.
                    If Rank > 3 Then
                        Rank = 0
                        If AttackFlags.HasFlag(CType(Context, PedContext).Handle, 100, AttackFlags.ProfileHandler) Then
                            ValueWriter.Write(Context, TSpecialAttack.ai_melee, ValueWriter.Handler)
                        End If
                    End If

                    If StateQuery.Query(Me, StateQuery.PrimaryHandler) Then
                        ' Under the primary query, the three melee and throw attacks are replaced
                        ' by groundPunch.
                        If ValueComparer.AreEqual(PedPropertyGetter.GetValue(Context, PedPropertyGetter.Handler), TSpecialAttack.ai_melee, False, ValueComparer.Handler) OrElse
                           ValueComparer.AreEqual(PedPropertyGetter.GetValue(Context, PedPropertyGetter.Handler), TSpecialAttack.ai_throwVictim, False, ValueComparer.Handler) OrElse
                           ValueComparer.AreEqual(PedPropertyGetter.GetValue(Context, PedPropertyGetter.Handler), TSpecialAttack.ai_thrownVehicle, False, ValueComparer.Handler) Then
                            ValueWriter.Write(Context, TSpecialAttack.groundPunch, ValueWriter.Handler)
                        End If
                    End If

                    ' This draw is the _hitCount that UpdateState uses as its time limit.
                    _hitCount = CShort(ArrayHelper.NextValue(PedBehaviorScript.ChannelHandle, 5000, 10000, ArrayHelper.Handler))
                    Armor = CByte(ArrayHelper.NextValue(PedBehaviorScript.ChannelHandle, 1, 4, ArrayHelper.Handler))

                    ' Range follows the value read back after the replacements above: True gives
                    ' 100, groundPunch 15, ai_melee 30 with Armor redrawn from 4 to 8, anything
                    ' else 50. Example: ai_throwVictim turned into groundPunch gives Range 15.
                    Dim state As Object = PedPropertyGetter.GetValue(Context, PedPropertyGetter.Handler)
                    If ValueComparer.AreEqual(state, True, False, ValueComparer.Handler) Then
                        Range = 100
                    ElseIf ValueComparer.AreEqual(state, TSpecialAttack.groundPunch, False, ValueComparer.Handler) Then
                        Range = 15
                    ElseIf ValueComparer.AreEqual(state, TSpecialAttack.ai_melee, False, ValueComparer.Handler) Then
                        Range = 30
                        Armor = CByte(ArrayHelper.NextValue(PedBehaviorScript.ChannelHandle, 4, 8, ArrayHelper.Handler))
                    Else
                        Range = 50
                    End If
                End If
            End Sub

            Friend Sub SetCooldown()
                ' UpdateState compares this against time since _moodStart for attacks outside the
                ' melee and throw cases.
                _cooldown = 1000
            End Sub

            Friend Sub UpdateState()
                Dim currentTime As Date = Clock.GetNow(Clock.Handler)
                Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, _meleeTimestamp, TimeMath.Handler)

                ' Either limit ends the attack. Example: _hitCount 6000 and Armor 2 end it once
                ' Accuracy reaches 2, even before 6000 has elapsed.
                If TimeSpanMath.GetTotal(elapsed, TimeSpanMath.Handler) > _hitCount OrElse Accuracy >= Armor Then
                    FrameDelay.Wait(Me, 0, FrameDelay.Handler)
                End If

                ' Any nonzero Aim needs the cached entity to exist; if it is gone, Aim drops to 0
                ' and the rest of the tick, including the final force, is skipped.
                If Aim > 0 Then
                    If Not EntityChecks.Check(CType(CType(Context, PedContext).CachedEntity, Entity), EntityChecks.ExistsHandler) Then
                        Aim = 0
                        Return
                    End If
                End If

                ' Aim 1 lasts a single tick: it becomes 2 and starts _moodStart, the clock every
                ' Aim 2 branch measures.
                If Aim = 1 Then
                    Aim = 2
                    If ValueComparer.AreEqual(PedPropertyGetter.GetValue(Context, PedPropertyGetter.Handler), TSpecialAttack.none, False, ValueComparer.Handler) Then
                        FrameDelay.Wait(Me, 0, FrameDelay.Handler)
                    End If
                    _moodStart = Clock.GetNow(Clock.Handler)
                ElseIf Aim = 2 Then
                    ' thrownVehicle ends at once; ai_melee and ai_throwVictim end after a total
                    ' above 10, raising Squad and keeping the cached entity as Target only under
                    ' the secondary query; every other value ends after _cooldown and raises Rank.
                    If ValueComparer.AreEqual(PedPropertyGetter.GetValue(Context, PedPropertyGetter.Handler), TSpecialAttack.ai_thrownVehicle, False, ValueComparer.Handler) Then
                        Aim = 0
                    ElseIf ValueComparer.AreEqual(PedPropertyGetter.GetValue(Context, PedPropertyGetter.Handler), TSpecialAttack.ai_melee, False, ValueComparer.Handler) OrElse
                           ValueComparer.AreEqual(PedPropertyGetter.GetValue(Context, PedPropertyGetter.Handler), TSpecialAttack.ai_throwVictim, False, ValueComparer.Handler) Then
                        ActionInvoker.Run(Context, False, False, ActionInvoker.Handler)
                        currentTime = Clock.GetNow(Clock.Handler)
                        elapsed = TimeMath.Subtract(currentTime, _moodStart, TimeMath.Handler)
                        If TimeSpanMath.GetTotal(elapsed, TimeSpanMath.Handler) > 10 Then
                            Aim = 0
                            FlagSetter.SetFlags(Context, False, False, FlagSetter.Handler)
                            If StateQuery.Query(Me, StateQuery.SecondaryHandler) Then
                                Squad += 1S
                                Target = CType(Context, PedContext).CachedEntity
                            Else
                                Target = Nothing
                            End If
                        End If
                    Else
                        AnimationControl.SetActive(Context, False, AnimationControl.Handler)
                        currentTime = Clock.GetNow(Clock.Handler)
                        elapsed = TimeMath.Subtract(currentTime, _moodStart, TimeMath.Handler)
                        If TimeSpanMath.GetTotal(elapsed, TimeSpanMath.Handler) > _cooldown Then
                            Aim = 0
                            ScriptInvoker2.Run(Context, False, ScriptInvoker2.Handler)
                            Rank += 1S
                        End If
                    End If

                    If ActionCheck.Check(Context, ActionCheck.Handler) Then
                        ' Each passing check pushes back the force below, which needs more than
                        ' 1000 since this stamp.
                        _lastHitTime2 = Clock.GetNow(Clock.Handler)
                    End If

                    ' Inside the Aim 2 branch, so the force fires only in the tick where Aim fell
                    ' from 2 to 0, on the context Target's bone toward the cached ped with 20000.
                    If Aim = 0 AndAlso EntityChecks.Check(CType(CType(Context, PedContext).CachedEntity, Entity), EntityChecks.ExistsHandler) AndAlso
                       TimeSpanMath.GetTotal(TimeMath.Subtract(Clock.GetNow(Clock.Handler), _lastHitTime2, TimeMath.Handler), TimeSpanMath.Handler) > 1000 Then
                        ForceApplier.Apply(BoneLookup.GetBone(CType(Context, PedContext).Target, BoneLookup.Handler), CType(CType(Context, PedContext).CachedEntity, Ped), 20000, ForceApplier.Handler)
                    End If
                End If
            End Sub

            Friend Sub AddIfAvailable(ByVal attack As TSpecialAttack, ByVal list As List(Of TSpecialAttack))
                ' Both the profile flag and the context flag must be set; no duplicate check is
                ' made here, which BuildAttackList's HashSet covers.
                If AttackFlags.HasFlag(CType(Context, PedContext).Handle, CInt(attack), AttackFlags.ProfileHandler) AndAlso AttackFlags.HasFlag(Context, CInt(attack), AttackFlags.ContextHandler) Then list.Add(attack)
            End Sub

            ''' <summary>
            ''' Non-vehicles give False; for a vehicle, seats -1 through 14 are checked and the
            ''' first existing occupant that is Source or whose key is in NearbyPeds gives True.
            ''' </summary>
            Friend Function IsPedInNearbyVehicle(ByVal entity As Entity) As Boolean
                If EntityChecks.Check(entity, EntityChecks.VehicleHandler) Then
                    Dim vehicle As Vehicle = CType(entity, Vehicle)
                    Dim occupant As Ped = Nothing

                    For seat As Short = -1 To 14
                        occupant = SeatOccupant.GetOccupant(vehicle, CType(seat, VehicleSeat), SeatOccupant.Handler)

                        If EntityChecks.Check(occupant, EntityChecks.ExistsHandler) AndAlso
                           (EntityComparer.AreEqual(occupant, CType(Source, Entity), EntityComparer.Handler) OrElse
                            ListContainsWith.Contains(NearbyPeds, EntityKeys.GetKey(occupant, EntityKeys.Handler), ListContainsWith.Handler)) Then
                            Return True
                        End If
                    Next

                    Return False
                End If

                Return False
            End Function

        End Class
    End Class
End Namespace
