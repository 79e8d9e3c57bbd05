' Drives ped interactions around the player from a loop method and two triggers that each choose
' one target ped. RecordPeds and getKicked both take the first qualifying ped near the player and
' add its handle to _handledPedIds, so later scans in either method and the periodic scan in
' RunLoop skip that ped. RecordPeds also wraps the ped in an InteractionController and appends it
' to _records, which RunLoop ticks through EventHub on each call and prunes when a tick throws.
' getKicked acts on the ped at once and keeps no record. RunLoop's seated branch paces its work
' with two timestamps, _lastTime and _startTime.
Namespace App

    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class InteractionModes

            ''' <summary>
            ''' Ticks every recorded controller, then does its seated-only work: it keeps the player
            ''' ragdolled, runs the retry timer and rescans nearby peds on a second timer.
            ''' </summary>
            Public Sub RunLoop()

                ' Walks backwards so that RemoveAt(index) only shifts entries already visited.
                ' With three records, removing index 1 leaves index 0 next, still unvisited and
                ' unmoved, whereas a forward loop would skip the record after each removal.
                For index As Integer = _records.Count - 1 To 0 Step -1
                    Try
                        EventHub.Dispatch(_records(index), EventHub.RecordTickRef)
                    Catch ex As Exception
                        ' A record whose tick throws is dropped, so one failing controller cannot
                        ' stop the others or throw again on every call.
                        _records.RemoveAt(index)
                    End Try
                Next

                ' Everything below runs only while _wasSeated is set. The controller ticks above
                ' run either way.
                If Not _wasSeated Then
                    Return
                End If

                ' When the player's character fails the AliveRef check, the owner tick is
                ' dispatched instead and the rest of the seated work is skipped for this call.
                If Not ActionCheck.Check(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), ActionCheck.AliveRef) Then
                    EventHub.Dispatch(Me, EventHub.OwnerTickRef)
                    Return
                End If

                ' Reapplied on each call that reaches this line, so the death ragdoll is held for
                ' as long as this branch keeps running.
                PedRagdoll.Apply(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), 20000, 20000, Game.Animation.TRagdollType.death, True, True, False, PedRagdoll.ApplyRef)
                NativeInvoker.Invoke(CType(3658658653323582058UL, GTA.Native.Hash), New GTA.Native.InputArgument() {ArgValues.FromInt(0, ArgValues.FromIntRef), AttachFlags.FromBool(True, AttachFlags.FromBoolRef)}, NativeInvoker.InvokeRef)

                Dim currentTime As Date = ClockHelper.GetNow(ClockHelper.NowRef)
                Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, _lastTime, TimeMath.SubtractRef)
                If TimeSpanMath.GetTotal(elapsed, TimeSpanMath.TotalRef) > TimeoutSeconds Then
                    ' Reset with a fresh GetNow, so the next timeout is measured from this moment
                    ' rather than accumulating.
                    _lastTime = ClockHelper.GetNow(ClockHelper.NowRef)
                    ' Decremented once per timeout and clamped at zero. From 1 it becomes 0; from
                    ' 0 it goes to -1 and is reset to 0, so the native below then receives 0 on
                    ' every later timeout.
                    _retryCount -= 1
                    If _retryCount < 0 Then
                        _retryCount = 0
                    End If
                    NativeInvoker.Invoke(CType(4179087318742194779UL, GTA.Native.Hash), New GTA.Native.InputArgument() {ArgValues.FromInt(0, ArgValues.FromIntRef), ArgValues.FromInt(_retryCount, ArgValues.FromIntRef)}, NativeInvoker.InvokeRef)
                End If

                NativeInvoker.Invoke(CType(11640392409260190239UL, GTA.Native.Hash), New GTA.Native.InputArgument() {ArgValues.FromInt(1, ArgValues.FromIntRef)}, NativeInvoker.InvokeRef)

                currentTime = ClockHelper.GetNow(ClockHelper.NowRef)
                elapsed = TimeMath.Subtract(currentTime, _startTime, TimeMath.SubtractRef)
                ' A second timer on _startTime throttles the ped scan to one pass per 1000 units
                ' of GetTotal, independent of the TimeoutSeconds timer above.
                If TimeSpanMath.GetTotal(elapsed, TimeSpanMath.TotalRef) > 1000.0 Then
                    _startTime = ClockHelper.GetNow(ClockHelper.NowRef)
                    ' Scans a radius of 100 around the position from VectorFactory rather than
                    ' around the ped list used elsewhere.
                    Dim nearbyPeds As GTA.Ped() = NearbyPedFinder.Find(VectorFactory.GetPosition(VectorFactory.PositionRef), 100.0F, NearbyPedFinder.FindRef)
                    For Each ped As GTA.Ped In nearbyPeds
                        ' The per-ped Try means an exception skips only that ped and the scan
                        ' continues.
                        Try
                            ' AndAlso short-circuits, so the player comparison and the handle
                            ' lookup run only on peds that exist, are alive and are peds. This
                            ' scan adds nothing to _handledPedIds, so the same ped can be picked
                            ' again on the next interval.
                            Dim isCandidate As Boolean = EntityChecker.Check(ped, EntityChecker.ExistsRef) AndAlso ActionCheck.Check(ped, ActionCheck.AliveRef) AndAlso ObjectChecks.Check(ped, ObjectChecks.IsPedRef) AndAlso Not EntityComparer.Compare(ped, ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), EntityComparer.SameRef) AndAlso Not _handledPedIds.Contains(EntityKeys.GetHandle(ped, EntityKeys.HandleRef))
                            If isCandidate Then
                                EntityFlags.Apply(ped, EntityFlags.ApplyRef)
                                Dim canSee As Boolean = Visibility.CanSee(ped, ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), Visibility.CanSeeRef)
                                If canSee Then
                                    ' The task is given a 5000 argument and runs only for peds
                                    ' that can see the player's character.
                                    TaskRunner.Run(BoneLookup.GetTask(ped, BoneLookup.TaskRef), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), 5000, TaskRunner.RunRef)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If

            End Sub

            ''' <summary>
            ''' Finds one unhandled ped near the player for the given mode and records a controller
            ''' for it. If no ped qualifies, nothing changes.
            ''' </summary>
            Public Sub RecordPeds(ByVal mode As TpedInteractMode)

                ' With KickEnabled on, a player failing PlayerStateRef gets no new record. With it
                ' off, the player's state is not checked here.
                If KickEnabled AndAlso Not PedQuery.Check(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), PedQuery.PlayerStateRef) Then
                    Return
                End If

                Dim target As GTA.Ped = Nothing
                ' The radius scales with AimSensitivity; for example, 35 × 1.5 gives 52.5.
                Dim nearbyPeds As GTA.Ped() = PedScanner.Scan(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), CSng(35.0 * PedBehaviorScript.AimSensitivity), PedScanner.ScanRef)
                For Each candidate As GTA.Ped In nearbyPeds
                    Try
                        ' The first match in scan order wins. This pass also rejects peds that
                        ' pass EntityChecker's DeadRef check.
                        Dim isCandidate As Boolean = EntityChecker.Check(candidate, EntityChecker.ExistsRef) AndAlso ActionCheck.Check(candidate, ActionCheck.AliveRef) AndAlso ObjectChecks.Check(candidate, ObjectChecks.IsPedRef) AndAlso Not ActionCheck.Check(candidate, ActionCheck.ExcludedRef) AndAlso Not PedQuery.Check(candidate, PedQuery.ExcludedRef) AndAlso Not EntityChecker.Check(candidate, EntityChecker.DeadRef) AndAlso Not _handledPedIds.Contains(EntityKeys.GetHandle(candidate, EntityKeys.HandleRef))
                        If isCandidate Then
                            target = candidate
                            Exit For
                        End If
                    Catch ex As Exception
                    End Try
                Next

                ' The robber-only fallback scans with the same radius and drops only the DeadRef
                ' condition, so a robber can receive a ped the first pass rejected for that
                ' reason.
                If Not EntityChecker.Check(target, EntityChecker.ExistsRef) AndAlso mode = TpedInteractMode.robber Then
                    Dim widerPeds As GTA.Ped() = PedScanner.Scan(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), CSng(35.0 * PedBehaviorScript.AimSensitivity), PedScanner.ScanRef)
                    For Each widerCandidate As GTA.Ped In widerPeds
                        Try
                            Dim isCandidate As Boolean = EntityChecker.Check(widerCandidate, EntityChecker.ExistsRef) AndAlso ActionCheck.Check(widerCandidate, ActionCheck.AliveRef) AndAlso ObjectChecks.Check(widerCandidate, ObjectChecks.IsPedRef) AndAlso Not ActionCheck.Check(widerCandidate, ActionCheck.ExcludedRef) AndAlso Not PedQuery.Check(widerCandidate, PedQuery.ExcludedRef) AndAlso Not _handledPedIds.Contains(EntityKeys.GetHandle(widerCandidate, EntityKeys.HandleRef))
                            If isCandidate Then
                                target = widerCandidate
                                Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If

                ' The handle goes into _handledPedIds before the controller is built, so no later
                ' scan in this class selects the same ped.
                If EntityChecker.Check(target, EntityChecker.ExistsRef) Then
                    _handledPedIds.Add(EntityKeys.GetHandle(target, EntityKeys.HandleRef))
                    Dim controller As New InteractionController(Me, target, mode)
                    ' From here RunLoop ticks the controller until a tick throws.
                    _records.Add(controller)
                End If

            End Sub

            ''' <summary>
            ''' Picks one unhandled ped close to the player and applies the kick sequence to it
            ''' directly, without creating a controller.
            ''' </summary>
            Public Sub getKicked()

                ' Gated on the player's PlayerStateRef check even when KickEnabled is off.
                If Not PedQuery.Check(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), PedQuery.PlayerStateRef) Then
                    Return
                End If

                Dim target As GTA.Ped = Nothing
                ' The first pass uses the narrower radius; at AimSensitivity 1 that is 20, against
                ' 35 for the fallback.
                Dim closePeds As GTA.Ped() = PedScanner.Scan(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), CSng(20.0 * PedBehaviorScript.AimSensitivity), PedScanner.ScanRef)
                For Each candidate As GTA.Ped In closePeds
                    Try
                        ' Unlike RecordPeds, this first pass also requires that the candidate can
                        ' see the player's character.
                        Dim isCandidate As Boolean = EntityChecker.Check(candidate, EntityChecker.ExistsRef) AndAlso ActionCheck.Check(candidate, ActionCheck.AliveRef) AndAlso ObjectChecks.Check(candidate, ObjectChecks.IsPedRef) AndAlso Not ActionCheck.Check(candidate, ActionCheck.ExcludedRef) AndAlso Not PedQuery.Check(candidate, PedQuery.ExcludedRef) AndAlso Visibility.CanSee(candidate, ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), Visibility.CanSeeRef) AndAlso Not _handledPedIds.Contains(EntityKeys.GetHandle(candidate, EntityKeys.HandleRef))
                        If isCandidate Then
                            target = candidate
                            Exit For
                        End If
                    Catch ex As Exception
                    End Try
                Next

                ' The fallback widens the radius and drops the visibility requirement.
                If Not EntityChecker.Check(target, EntityChecker.ExistsRef) Then
                    Dim widerPeds As GTA.Ped() = PedScanner.Scan(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), CSng(35.0 * PedBehaviorScript.AimSensitivity), PedScanner.ScanRef)
                    For Each widerCandidate As GTA.Ped In widerPeds
                        Try
                            Dim isCandidate As Boolean = EntityChecker.Check(widerCandidate, EntityChecker.ExistsRef) AndAlso ActionCheck.Check(widerCandidate, ActionCheck.AliveRef) AndAlso ObjectChecks.Check(widerCandidate, ObjectChecks.IsPedRef) AndAlso Not ActionCheck.Check(widerCandidate, ActionCheck.ExcludedRef) AndAlso Not PedQuery.Check(widerCandidate, PedQuery.ExcludedRef) AndAlso Not _handledPedIds.Contains(EntityKeys.GetHandle(widerCandidate, EntityKeys.HandleRef))
                            If isCandidate Then
                                target = widerCandidate
                                Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If

                ' With no target from either pass, nothing is marked or changed.
                If Not EntityChecker.Check(target, EntityChecker.ExistsRef) Then
                    Return
                End If

                ' The ped is marked handled before any action, so RecordPeds and RunLoop's scan
                ' skip it from now on.
                _handledPedIds.Add(EntityKeys.GetHandle(target, EntityKeys.HandleRef))
                ' The task is cleared before the weapon, native and force steps, so they apply to
                ' an idle ped.
                EntityCleanup.Clear(BoneLookup.GetTask(target, BoneLookup.TaskRef), EntityCleanup.ClearRef)
                MessageSender.Send(HashSeed.GetWeapons(target, HashSeed.WeaponsRef), MessageSender.SendRef)
                ' Unarmed is chosen on the same weapons object that was passed to MessageSender
                ' just above.
                WeaponSelector.Choose(HashSeed.GetWeapons(target, HashSeed.WeaponsRef), GTA.Native.WeaponHash.Unarmed, WeaponSelector.ChooseRef)
                ' The same native is called twice on the target, with 5 and then 46, each paired
                ' with True.
                NativeInvoker.Invoke(CType(11490816196028522521UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(target, NativeArgs.FromPedRef), ArgValues.FromInt(5, ArgValues.FromIntRef), AttachFlags.FromBool(True, AttachFlags.FromBoolRef)}, NativeInvoker.InvokeRef)
                NativeInvoker.Invoke(CType(11490816196028522521UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(target, NativeArgs.FromPedRef), ArgValues.FromInt(46, ArgValues.FromIntRef), AttachFlags.FromBool(True, AttachFlags.FromBoolRef)}, NativeInvoker.InvokeRef)
                AnimationControl.Toggle(target, True, AnimationControl.ToggleRef)
                ' Force is applied relative to the player's character with a value of 20000.
                ForceApplier.Apply(BoneLookup.GetTask(target, BoneLookup.TaskRef), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerRef), ModelLookup.CharacterRef), 20000, ForceApplier.ApplyRef)

            End Sub

            Partial Friend Class InteractionController

                ''' <summary>
                ''' Holds the InteractionModes that created this controller, stored as Object.
                ''' </summary>
                Private _pageInfo As Object
                Private _target As Object
                ''' <summary>
                ''' Starts at 1 in the constructor.
                ''' </summary>
                Private _stage As Byte
                ''' <summary>
                ''' Set to creation time, as is _expiresAt.
                ''' </summary>
                Private _startTime As Date
                Private _endTime As Date
                ''' <summary>
                ''' Holds the blip returned by target.AddBlip.
                ''' </summary>
                Private _blip As Object
                Private _mode As TpedInteractMode
                Private _distanceBias As Double
                Private _originY As Double
                Private _owner As Object
                Private _expiresAt As Date

                ''' <summary>A bystander visit in mode: the ped gets a blip and walks to the player (stage 1).</summary>
                Public Sub New(modes As InteractionModes, target As GTA.Ped, mode As TpedInteractMode)
                    _pageInfo = modes
                    _target = target
                    _mode = mode
                    _stage = 1
                    _startTime = DateTime.Now
                    ' Starts equal to the creation time, not a later moment.
                    _expiresAt = DateTime.Now
                    _blip = target.AddBlip()
                End Sub

            End Class

        End Class

    End Class

End Namespace
