' Steers a ped toward a point or a live entity each time UpdateMovement is called, by writing a
' smoothed velocity straight onto it. State carries across calls in three members: _cameraOffset
' holds a detour waypoint, Heading holds the last velocity applied, and Threat is a ramp that is
' reset to 0 and raised toward 1 to scale speed. When a ray toward the goal is blocked, the method
' puts a waypoint just short of the obstacle and shifts it using six short probes. Later calls
' chase that waypoint until the ped gets within one unit of it. CanAttack reports whether the
' context's special attack is one of two kinds.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class AttackState

        ''' <summary>
        ''' Called repeatedly with the same destination. Each call reads and updates _cameraOffset,
        ''' Heading and Threat, so the result of one call shapes the next. When targetEntity exists,
        ''' its position replaces the destination argument.
        ''' </summary>
        Friend Sub UpdateMovement(ByVal destination As Vector3, ByVal targetEntity As Entity)

            ScriptInvoker.Run(Me, ScriptInvoker.Prepare)
            CType(Context, PedContext).IsCalm = True
            Dim actor As Ped = CType(CType(Context, PedContext).Target, Ped)
            Dim stopDistance As Double = 2
            Dim targetPos As Vector3 = destination
            Dim temp As Vector3
            Dim reachedWaypoint As Boolean = False
            ' A zero vector means no waypoint is set. A stored waypoint is dropped once the ped is
            ' within 1 unit of it, so the ped heads back to the real destination.
            If VectorCompare.Compare(_cameraOffset, New Vector3, VectorCompare.IsNotEqual) Then
                temp = EntityPosition.Get(actor, EntityPosition.Position)
                reachedWaypoint = VectorDistance.Measure(temp, _cameraOffset, VectorDistance.DistanceTo) < 1
            End If
            If reachedWaypoint Then
                _cameraOffset = New Vector3
            End If

            ' For a live entity, the stop point is pulled back toward the ped. targetPos keeps the
            ' entity's own position for the facing vector and the ceiling probe.
            If EntityChecks.Check(targetEntity, EntityChecks.ExistsCheck) Then
                destination = EntityPosition.Get(targetEntity, EntityPosition.Position)
                targetPos = destination
                Dim away As Vector3 = VectorMath.Apply(VectorOps.Apply(EntityPosition.Get(actor, EntityPosition.Position), destination, VectorOps.Subtract), VectorMath.Normalize)
                ' Z is cleared after normalizing, so the offset is horizontal and shrinks when the
                ' ped is far above or below the target.
                away.Z = 0
                ' Stop point = target + away × 2 × 0.8. On level ground that is 1.6 units from the
                ' target on the ped's side.
                destination = VectorOps.Apply(destination, FloatMath.Apply(FloatMath.Apply(away, stopDistance, FloatMath.Scale), 0.8F, FloatMath.Scale), VectorOps.Add)
            End If

            ' An active waypoint becomes the goal. stopDistance 0 then keeps the ped moving,
            ' because distance below is still measured to the destination, not to the waypoint.
            Dim goal As Vector3 = _cameraOffset
            If VectorCompare.Compare(goal, New Vector3, VectorCompare.IsEqual) Then
                goal = destination
            Else
                stopDistance = 0
            End If

            ' Lifts the goal: to Z = 10 when the context target is below Z = 1, otherwise 10 units
            ' above the goal's current height.
            If (PedRangeCheck.Check(actor, -1, PedRangeCheck.IsNear) AndAlso goal.Z < 2) OrElse StateQuery.Check(Me, StateQuery.NeedsLift) Then
                If EntityPosition.Get(CType(Context, PedContext).Target, EntityPosition.Position).Z < 1 Then
                    goal.Z = 10
                Else
                    goal.Z += 10
                End If
            End If

            Dim direction As Vector3 = VectorMath.Apply(VectorOps.Apply(goal, EntityPosition.Get(actor, EntityPosition.Position), VectorOps.Subtract), VectorMath.Normalize)
            temp = EntityPosition.Get(actor, EntityPosition.Position)
            Dim distance As Double = VectorDistance.Measure(temp, destination, VectorDistance.DistanceTo)
            ' Speed scales with distance to the destination and is clamped between 5 and 100. For
            ' example, 40 units gives 50 × 0.4 = 20, 5 units gives 50 × 0.1 = 5, and 300 units
            ' gives 50 × 2 = 100.
            Dim speed As Double = 50 * MathUtil.Apply(0.1, MathUtil.Apply(2, distance / 100, MathUtil.Min), MathUtil.Max)
            ' Offset2 always points from the ped to the real target position, even while the ped
            ' is steering toward a detour waypoint.
            CType(Context, PedContext).Offset2 = VectorMath.Apply(VectorOps.Apply(targetPos, EntityPosition.Get(actor, EntityPosition.Position), VectorOps.Subtract), VectorMath.Normalize)

            If distance > stopDistance Then
                ' Moves Heading 2.5% of the way toward direction × speed × Threat on each call.
                ' This smooths out sharp turns. Because Threat starts at 0 after a stop, the ped
                ' also builds up speed gradually.
                Heading = VectorOps.Apply(Heading, FloatMath.Apply(VectorOps.Apply(FloatMath.Apply(FloatMath.Apply(direction, speed, FloatMath.Scale), Threat, FloatMath.Scale), Heading, VectorOps.Subtract), 0.025F, FloatMath.Scale), VectorOps.Add)
                EntityActions.Apply(actor, Heading, EntityActions.SetVelocity)
                ' Threat rises by 0.1 per call while below 1, so full speed is reached only after
                ' about ten moving calls.
                If Threat < 1 Then
                    Threat += 0.1
                End If
            Else

                ' no movement when not needed
                Heading = New Vector3
                ' Inside the stop radius, the velocity decays by 5% per call instead of being
                ' zeroed. Threat and the waypoint are reset so the next approach starts fresh.
                EntityActions.Apply(actor, FloatMath.Apply(EntityPosition.Get(actor, EntityPosition.Velocity), 0.95F, FloatMath.Scale), EntityActions.SetVelocity)
                Threat = 0
                _cameraOffset = New Vector3
            End If

            ' The ray ends one unit short of the goal. It skips the ped itself, and the check
            ' below ignores hits on the cached entity and on Source, so those never count as
            ' obstacles.
            Dim hit As RaycastResult = Raycaster.Cast(EntityPosition.Get(actor, EntityPosition.Position), VectorOps.Apply(goal, direction, VectorOps.Subtract), IntersectOptions.Everything, actor, Raycaster.IgnoringEntity)
            ' Avoidance runs only when more than 3 units from the destination and the ray hit
            ' something else. Otherwise any existing waypoint is left unchanged.
            If distance > 3 AndAlso HitUtil.Check(hit, HitUtil.DidHit) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(CType(Context, PedContext).CachedEntity, Entity), EntityComparer.IsEqual) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(Source, Entity), EntityComparer.IsEqual) Then

                Dim canForward As Boolean = True
                Dim canBack As Boolean = True
                Dim canRight As Boolean = True
                Dim canLeft As Boolean = True
                Dim canUp As Boolean = True
                Dim canDown As Boolean = True
                ' side is the horizontal direction 90 degrees from the ped's heading. It is the
                ' axis for the right and left probes.
                Dim side As Vector3 = GeometryHelper.Apply(HeadingGetter.Get(actor, HeadingGetter.Heading) + 90, GeometryHelper.DirectionFromHeading)
                ' The new waypoint starts one unit back from the hit point along the travel
                ' direction. The probes below then nudge it.
                _cameraOffset = VectorOps.Apply(DistanceHelper.Get(hit, DistanceHelper.HitPosition), direction, VectorOps.Subtract)
                Dim flatDir As Vector3 = direction
                flatDir.Z = 0

                ' Each of the six probes casts 2 units from the ped. A probe counts as blocked
                ' unless its hit is the cached entity or Source.
                hit = Raycaster.Cast(EntityPosition.Get(actor, EntityPosition.Position), VectorOps.Apply(EntityPosition.Get(actor, EntityPosition.Position), FloatMath.Apply(flatDir, 2, FloatMath.Scale), VectorOps.Add), IntersectOptions.Everything, actor, Raycaster.IgnoringEntity)
                If HitUtil.Check(hit, HitUtil.DidHit) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(CType(Context, PedContext).CachedEntity, Entity), EntityComparer.IsEqual) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(Source, Entity), EntityComparer.IsEqual) Then
                    canForward = False
                End If

                hit = Raycaster.Cast(EntityPosition.Get(actor, EntityPosition.Position), VectorOps.Apply(EntityPosition.Get(actor, EntityPosition.Position), FloatMath.Apply(flatDir, -2, FloatMath.Scale), VectorOps.Add), IntersectOptions.Everything, actor, Raycaster.IgnoringEntity)
                If HitUtil.Check(hit, HitUtil.DidHit) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(CType(Context, PedContext).CachedEntity, Entity), EntityComparer.IsEqual) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(Source, Entity), EntityComparer.IsEqual) Then
                    canBack = False
                End If

                hit = Raycaster.Cast(EntityPosition.Get(actor, EntityPosition.Position), VectorOps.Apply(EntityPosition.Get(actor, EntityPosition.Position), FloatMath.Apply(side, 2, FloatMath.Scale), VectorOps.Add), IntersectOptions.Everything, actor, Raycaster.IgnoringEntity)
                If HitUtil.Check(hit, HitUtil.DidHit) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(CType(Context, PedContext).CachedEntity, Entity), EntityComparer.IsEqual) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(Source, Entity), EntityComparer.IsEqual) Then
                    canRight = False
                End If

                hit = Raycaster.Cast(EntityPosition.Get(actor, EntityPosition.Position), VectorOps.Apply(EntityPosition.Get(actor, EntityPosition.Position), FloatMath.Apply(side, -2, FloatMath.Scale), VectorOps.Add), IntersectOptions.Everything, actor, Raycaster.IgnoringEntity)
                If HitUtil.Check(hit, HitUtil.DidHit) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(CType(Context, PedContext).CachedEntity, Entity), EntityComparer.IsEqual) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(Source, Entity), EntityComparer.IsEqual) Then
                    canLeft = False
                End If

                hit = Raycaster.Cast(EntityPosition.Get(actor, EntityPosition.Position), VectorOps.Apply(EntityPosition.Get(actor, EntityPosition.Position), FloatMath.Apply(VectorFactory.Get(VectorFactory.Vertical), 2, FloatMath.Scale), VectorOps.Add), IntersectOptions.Everything, actor, Raycaster.IgnoringEntity)
                If HitUtil.Check(hit, HitUtil.DidHit) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(CType(Context, PedContext).CachedEntity, Entity), EntityComparer.IsEqual) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(Source, Entity), EntityComparer.IsEqual) Then
                    canUp = False
                End If

                hit = Raycaster.Cast(EntityPosition.Get(actor, EntityPosition.Position), VectorOps.Apply(EntityPosition.Get(actor, EntityPosition.Position), FloatMath.Apply(VectorFactory.Get(VectorFactory.Vertical), -2, FloatMath.Scale), VectorOps.Add), IntersectOptions.Everything, actor, Raycaster.IgnoringEntity)
                If HitUtil.Check(hit, HitUtil.DidHit) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(CType(Context, PedContext).CachedEntity, Entity), EntityComparer.IsEqual) AndAlso Not EntityComparer.Compare(HitEntityFinder.Get(hit, HitEntityFinder.HitEntity), CType(Source, Entity), EntityComparer.IsEqual) Then
                    canDown = False
                End If

                ' Casts from the real target position up to 50 units against map geometry only, to
                ' find a ceiling above it.
                hit = GroundRaycaster.Cast(targetPos, VectorOps.Apply(targetPos, FloatMath.Apply(VectorFactory.Get(VectorFactory.Vertical), 50, FloatMath.Scale), VectorOps.Add), IntersectOptions.Map, GroundRaycaster.Raycast)
                If HitUtil.Check(hit, HitUtil.DidHit) Then
                    ' If the waypoint is already within 1 unit of that ceiling or above it, upward
                    ' shifts are disallowed.
                    If _cameraOffset.Z > DistanceHelper.Get(hit, DistanceHelper.HitPosition).Z - 1 Then
                        canUp = False
                    End If
                End If

                ' Each axis is shifted on its own by 2 units, with the first direction on each
                ' axis preferred. For example, if up is blocked, down is open, forward is open and
                ' right is blocked but left is open, the waypoint moves down 2, forward 2 and left
                ' 2. An axis with both sides blocked is left unchanged.
                If canUp Then
                    _cameraOffset = VectorOps.Apply(_cameraOffset, FloatMath.Apply(VectorFactory.Get(VectorFactory.Vertical), 2, FloatMath.Scale), VectorOps.Add)
                ElseIf canDown Then
                    _cameraOffset = VectorOps.Apply(_cameraOffset, FloatMath.Apply(VectorFactory.Get(VectorFactory.Vertical), -2, FloatMath.Scale), VectorOps.Add)
                End If

                If canForward Then
                    _cameraOffset = VectorOps.Apply(_cameraOffset, FloatMath.Apply(flatDir, 2, FloatMath.Scale), VectorOps.Add)
                ElseIf canBack Then
                    _cameraOffset = VectorOps.Apply(_cameraOffset, FloatMath.Apply(flatDir, -2, FloatMath.Scale), VectorOps.Add)
                End If

                If canRight Then
                    _cameraOffset = VectorOps.Apply(_cameraOffset, FloatMath.Apply(side, 2, FloatMath.Scale), VectorOps.Add)
                ElseIf canLeft Then
                    _cameraOffset = VectorOps.Apply(_cameraOffset, FloatMath.Apply(side, -2, FloatMath.Scale), VectorOps.Add)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns True only when the context's SpecialAttack is ai_melee or ai_throwVictim. Every
        ''' other value returns False.
        ''' </summary>
        Friend Function CanAttack() As Boolean
            If Context.SpecialAttack = TSpecialAttack.ai_melee OrElse Context.SpecialAttack = TSpecialAttack.ai_throwVictim Then
                Return True
            End If
            Return False
        End Function

    End Class
End Class
End Namespace
