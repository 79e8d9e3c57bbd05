' Applies per-tick effects of a grab controller to its target and runs a small spawn sequence.
' When the target moves fast, UpdatePedBehavior knocks over and shoves nearby peds that touch it
' and damages and shoves touching vehicles. It records each handle in HandledPeds, so an entity is
' hit only once until Reset clears the set. While _isFlagged is set, it watches for one impact and
' then applies tasks to the target. RunStateMachine advances _currentState across calls, creating
' a prop and finishing setup once the prop exists.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Grabbing
    Partial Class GrabController

        ''' <summary>
        ''' Holds the per-tick collision handling. The target is fetched again through TargetProxy
        ''' at every use rather than cached, and collided records whether anything was hit during
        ''' this call.
        ''' </summary>
        Friend Sub UpdatePedBehavior()
            Dim collided As Boolean

            ' The whole update is skipped while the target does not exist or while PedQuery
            ' reports its state, so nothing below runs on a missing target.
            If Not EntityChecks.Check(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityChecks.ExistsFn) Then
                Return
            End If

            If PedQuery.Test(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), PedQuery.StateFn) Then
                Return
            End If

            collided = False
            Dim targetVelocity As Vector3 = EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.VelocityFn)

            ' Peds and vehicles are only scanned while the target's velocity length is above 10.
            ' The later impact check and the timer still run at lower speeds.
            If VectorDistance2.Length(targetVelocity, VectorDistance2.LengthFn) > 10.0F Then
                'peds within 15m of the target
                Dim peds As Ped() = NearbyPedFinder.Find(EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.PositionFn), 15.0F, NearbyPedFinder.FindFn)

                For i As Integer = 0 To peds.Length - 1
                    Dim nearbyPed As Ped = peds(i)

                    ' A ped qualifies when it exists, was not handled before, is not the Anchor
                    ' itself, and fails ActionCheck. Peds attached to the Anchor are excluded on
                    ' the next line.
                    If EntityChecks.Check(nearbyPed, EntityChecks.ExistsFn) AndAlso
                        Not HandledPeds.Contains(EntityKeys.GetKey(nearbyPed, EntityKeys.HandleFn)) AndAlso
                        EntityKeys.GetKey(nearbyPed, EntityKeys.HandleFn) <> EntityKeys.GetKey(Anchor, EntityKeys.HandleFn) AndAlso
                        Not ActionCheck.Check(nearbyPed, ActionCheck.CheckFn) Then

                        If Not EntityFilter.Test(nearbyPed, CType(Anchor, Entity), EntityFilter.AttachedFn) Then
                            ' Contact is tested in both directions, because either entity may
                            ' report it.
                            Dim touching As Boolean = (EntityFilter.Test(nearbyPed, TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityFilter.ContactFn) OrElse
                                EntityFilter.Test(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), nearbyPed, EntityFilter.ContactFn)) AndAlso
                                Not ActionCheck.Check(nearbyPed, ActionCheck.CheckFn)

                            ' Without reported contact, a capsule around the ped is used as a
                            ' fallback. The radius doubles from 0.75 to 1.5 when the probe around
                            ' the ped succeeds, and the cast ignores the ped itself, so it only
                            ' counts as touching if the first hit is the target.
                            If Not touching Then
                                Dim radius As Double = 0.75
                                If RayCaster.Probe(nearbyPed, 1.5, IntersectOptions.Everything, 0.5, False, RayCaster.ProbeFn) Then
                                    radius = 1.5
                                End If

                                Dim hit As RaycastResult = RaycastSpawner.Capsule(EntityPosition.Get(nearbyPed, EntityPosition.PositionFn), EntityPosition.Get(nearbyPed, EntityPosition.PositionFn), CSng(radius), IntersectOptions.Everything, nearbyPed, RaycastSpawner.CapsuleFn)
                                If HitUtil.Test(hit, HitUtil.HitEntityFn) AndAlso EntityComparer.Same(HitEntityFinder.GetEntity(hit, HitEntityFinder.GetEntityFn), TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityComparer.SameFn) Then
                                    touching = True
                                End If
                            End If

                            If touching Then
                                ' Adding the handle first keeps the ped from being processed again
                                ' on later ticks, even if the steps below fail.
                                HandledPeds.Add(EntityKeys.GetKey(nearbyPed, EntityKeys.HandleFn))
                                collided = True

                                If PedQuery.Test(nearbyPed, PedQuery.StateFn) Then
                                    EntityCleanup.Run(nearbyPed, EntityCleanup.RunFn)
                                End If

                                ' The task delay is a value from the 10-50 range times the ped's
                                ' stat, unless CachedMaxIndex is set (not -1), which replaces it.
                                ' DensityScale then scales the result. For example, 20 times 1.5
                                ' gives 30, while a CachedMaxIndex of 40 with a DensityScale of
                                ' 0.5 gives 20. A DensityScale of 0 skips the tasks.
                                Dim delay As Double = ArrayHelper.Between(PathResolver.Get(PathResolver.GetFn), 10, 50, ArrayHelper.BetweenFn) * PedStats.Get(nearbyPed, PedStats.GetFn)
                                If CachedMaxIndex > -1 Then
                                    delay = CachedMaxIndex
                                End If
                                delay *= DensityScale

                                If delay > 0 Then
                                    PedTasks.Apply(nearbyPed, CInt(MathUtil2.Round(delay, MathUtil2.RoundFn)), CType(Anchor, Ped), True, PedTasks.ApplyFn)
                                End If

                                ' The ragdoll flag is cleared and then set again before the 2000
                                ' ms ragdoll is applied.
                                AnimationControl.SetFlag(nearbyPed, False, AnimationControl.RagdollFlagFn)
                                AnimationControl.SetFlag(nearbyPed, True, AnimationControl.RagdollFlagFn)
                                PedRagdoll.Apply(nearbyPed, 2000, 2000, Game.Animation.TRagdollType.Unspecified, True, True, False, PedRagdoll.ApplyFn)
                                ' The ped first takes on the target's velocity. A force of its own
                                ' velocity plus half the target's is then applied. With a target
                                ' velocity of (12,0,0), the force becomes (18,0,0).
                                EntityActions.SetVector(nearbyPed, EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.VelocityFn), EntityActions.VelocityFn)
                                'push the ped along with half of the target's velocity
                                EntityActions.SetVector(nearbyPed, VectorOps.Add(EntityPosition.Get(nearbyPed, EntityPosition.VelocityFn), FloatMath.Scale(EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.VelocityFn), 0.5F, FloatMath.ScaleFn), VectorOps.AddFn), EntityActions.ForceFn)
                            End If
                        End If
                    End If
                Next

                'vehicles within 15m of the target
                Dim vehicles As Vehicle() = VehicleSearch.Find(EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.PositionFn), 15.0F, VehicleSearch.FindFn)

                ' Vehicles share the HandledPeds set with peds, so a vehicle handle is also
                ' processed only once until Reset.
                For j As Integer = 0 To vehicles.Length - 1
                    Dim nearbyVehicle As Vehicle = vehicles(j)

                    If EntityChecks.Check(nearbyVehicle, EntityChecks.ExistsFn) AndAlso
                        Not HandledPeds.Contains(EntityKeys.GetKey(nearbyVehicle, EntityKeys.HandleFn)) AndAlso
                        (EntityFilter.Test(nearbyVehicle, TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityFilter.ContactFn) OrElse
                        EntityFilter.Test(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), nearbyVehicle, EntityFilter.ContactFn)) Then

                        HandledPeds.Add(EntityKeys.GetKey(nearbyVehicle, EntityKeys.HandleFn))
                        collided = True

                        ' Damage is applied at the target's position expressed as an offset
                        ' relative to the vehicle, so the dent appears on the side that was
                        ' struck.
                        Dim offset As Vector3 = BoneOps.GetOffset(nearbyVehicle, EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.PositionFn), BoneOps.GetOffsetFn)
                        NativeInvoker.Call(Hash.SET_VEHICLE_DAMAGE, New InputArgument() {
                            EntityArgs.From(nearbyVehicle, EntityArgs.FromFn),
                            FloatArgs.From(offset.X, FloatArgs.FromFn),
                            FloatArgs.From(offset.Y, FloatArgs.FromFn),
                            FloatArgs.From(offset.Z, FloatArgs.FromFn),
                            NativeArgs2.From(1000.0, NativeArgs2.FromFn),
                            NativeArgs2.From(1000.0, NativeArgs2.FromFn),
                            ArgValues.From(1, ArgValues.FromFn)}, NativeInvoker.CallFn)

                        EntityActions.SetVector(nearbyVehicle, EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.VelocityFn), EntityActions.VelocityFn)
                        'push the vehicle along with half of the target's velocity
                        EntityActions.SetVector(nearbyVehicle, VectorOps.Add(EntityPosition.Get(nearbyVehicle, EntityPosition.VelocityFn), FloatMath.Scale(EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.VelocityFn), 0.5F, FloatMath.ScaleFn), VectorOps.AddFn), EntityActions.ForceFn)
                    End If
                Next
            End If

            ' This one-shot impact check needs _isFlagged, a positive CachedIndex and a positive
            ' DensityScale. Clearing _isFlagged below stops it from firing again until Reset.
            If _isFlagged AndAlso CachedIndex > 0 AndAlso DensityScale > 0 Then
                If Not collided Then
                    ' If the scans above found nothing, a ray is cast from the target one unit
                    ' along its normalized velocity, ignoring the target. A 0.5-radius capsule at
                    ' its position follows as a second test.
                    Dim ray As RaycastResult = Raycaster.Cast(EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.PositionFn), VectorOps.Add(EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.PositionFn), VectorMath.Normalize(EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.VelocityFn), VectorMath.NormalizeFn), VectorOps.AddFn), IntersectOptions.Everything, TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), Raycaster.RaycastFn)
                    collided = HitUtil.Test(ray, HitUtil.HitAnythingFn)

                    If Not collided Then
                        ray = RaycastSpawner.Capsule(EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.PositionFn), EntityPosition.Get(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityPosition.PositionFn), 0.5F, IntersectOptions.Everything, TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), RaycastSpawner.CapsuleFn)
                        collided = HitUtil.Test(ray, HitUtil.HitAnythingFn)
                    End If
                End If

                If collided Then
                    _isFlagged = False

                    If EntityChecks.Check(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), EntityChecks.AliveFn) Then
                        ' The target gets tasks only while alive, with a duration of CachedIndex
                        ' times DensityScale rounded. For example, 4 times 1.5 gives 6.
                        PedTasks.Apply(CType(TargetProxy.GetTarget(Me, TargetProxy.GetTargetFn), Ped), CInt(MathUtil2.Round(CachedIndex * DensityScale, MathUtil2.RoundFn)), CType(Anchor, Ped), False, PedTasks.ApplyFn)
                    End If
                End If
            End If

            Dim currentTime As DateTime = Clock.Now(Clock.NowFn)
            ' Once more than 5000 ms have passed since Expiry, NativeCover runs and the controller
            ' event is raised. This code does not move Expiry, so the condition stays true on
            ' later calls unless something else updates it.
            Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, Expiry, TimeMath.SubtractFn)
            If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsFn) > 5000 Then
                NativeCover.Invoke(Me, Nothing, NativeCover.InvokeFn)
                EventHub.Raise(Me, EventHub.RaiseFn)
            End If
        End Sub

        ''' <summary>
        ''' Returns _cachedObj cast to Entity. SetTargetEntity is the setter that also raises the
        ''' controller event.
        ''' </summary>
        Public Function GetTargetEntity() As Entity
            Return CType(_cachedObj, Entity)
        End Function

        Public Sub SetTargetEntity(value As Entity)
            _cachedObj = value
            EventHub.Raise(Me, EventHub.RaiseFn)
        End Sub

        ''' <summary>
        ''' Restores the defaults that UpdatePedBehavior relies on: the impact check is armed again,
        ''' and previously hit peds and vehicles become eligible again. A CachedMaxIndex of -1 means
        ''' no delay override, and a CachedIndex of 0 keeps the impact check disabled.
        ''' </summary>
        Friend Sub Reset()
            _isFlagged = True
            DensityScale = 1
            HandledPeds.Clear()
            CachedMaxIndex = -1
            CachedIndex = 0
        End Sub

        ''' <summary>
        ''' Finds entities within 5 units of center whose model hash equals that of ModelName and
        ''' that fail ObjectChecks, and passes each one to MessageSender.
        ''' </summary>
        Public Shared Sub ScanAreaForPeds(center As Vector3)
            Dim wantedModel As New Model(DirectCast(ModelName, String))
            ModelUnloader.Apply(wantedModel, ModelUnloader.ApplyFn)

            Try
                Dim entities As Entity() = DecalSpawnHelper.GetEntities(center, 5.0F, DecalSpawnHelper.GetEntitiesFn)

                For i As Integer = 0 To entities.Length - 1
                    Dim candidate As Entity = entities(i)

                    ' Each candidate is wrapped on its own, so an exception from one entity does
                    ' not stop the loop. The outer Try covers the entity lookup itself.
                    Try
                        If EntityChecks.Check(candidate, EntityChecks.ExistsFn) Then
                            Dim candidateModel As Model = ModelLoader2.GetModel(candidate, ModelLoader2.GetModelFn)

                            If ModelHandles.GetHash(candidateModel, ModelHandles.GetHashFn) = ModelHandles.GetHash(wantedModel, ModelHandles.GetHashFn) AndAlso
                                Not ObjectChecks.Check(candidate, ObjectChecks.CheckFn) Then
                                MessageSender.Send(candidate, MessageSender.SendFn)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' _currentState 0 or below means idle. State 1 creates the prop at a random point and
        ''' moves to 2. State 2 waits for the prop to exist and then moves to 3, or falls back to 0
        ''' after more than 200 ms. State 3 returns to 0 after more than 10 ms. Each call performs
        ''' at most one step, and _nextCheckAt is stamped at every transition that starts a wait.
        ''' </summary>
        Friend Sub RunStateMachine()
            Dim currentTime As DateTime
            Dim elapsed As TimeSpan

            If _currentState > 0 Then
                If _currentState = 1 Then
                    ModelUnloader.Apply(_primaryModel, ModelUnloader.ApplyFn)
                    _heldEntity = PropFactory.Invoke(_primaryModel, Geometry.RandomPoint(15.0, 15.0, True, Geometry.RandomPointFn), False, False, PropFactory.CreateFn)
                    _currentState = 2
                    _nextCheckAt = Clock.Now(Clock.NowFn)
                ElseIf _currentState = 2 Then
                    If EntityChecks.Check(CType(_heldEntity, Entity), EntityChecks.ExistsFn) Then
                        _currentState = 3
                        AnimationControl.SetFlag(_heldEntity, False, AnimationControl.FreezeFlagFn)
                        ' These setup steps run only once the created prop is confirmed to exist,
                        ' since the prop may not appear on the same tick that created it.
                        HotkeyBinder.Bind(_heldEntity, 0, HotkeyBinder.BindFn)
                        ControllerSetup.Setup(Me, ControllerSetup.SetupFn)
                        _nextCheckAt = Clock.Now(Clock.NowFn)
                    Else
                        'give up if the entity did not appear in time
                        currentTime = Clock.Now(Clock.NowFn)
                        elapsed = TimeMath.Subtract(currentTime, _nextCheckAt, TimeMath.SubtractFn)
                        If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsFn) > 200 Then
                            _currentState = 0
                        End If
                    End If
                ElseIf _currentState = 3 Then
                    currentTime = Clock.Now(Clock.NowFn)
                    elapsed = TimeMath.Subtract(currentTime, _nextCheckAt, TimeMath.SubtractFn)
                    If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsFn) > 10 Then
                        _currentState = 0
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
