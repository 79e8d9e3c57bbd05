' Each call runs one tick of a contact-push routine for Target, and does nothing while not running
' or during the first second after ReferenceTime. It drops stale or vanished ped records, finds
' one entity touching Target, and filters out held, excluded, already handled, slow or receding
' entities. It then scales a push velocity from both speeds and applies ragdoll, vehicle damage,
' velocity changes and a physics force, with extra handling for bike riders and convoy members.
' The fields _trackedEntries, _trackedHandles, _lockTime and _lockPosition carry state between
' ticks; the lock pair keeps Target pinned for 500 ms after some vehicle impacts.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports Grabbing

Namespace App

    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Friend Sub RunPursuit()
                If Not IsRunning Then
                    Return
                End If
                If Now.Subtract(ReferenceTime).TotalMilliseconds < 1000 Then
                    Return
                End If

                ' Walks backwards so that removing index i never shifts an entry that is still to
                ' be visited. Each exception below is caught at once and just marks the record for
                ' removal.
                For i As Integer = GetTimedRecordCount(_trackedEntries) - 1 To 0 Step -1
                    Try
                        ' A record more than one second old counts as stale, just like one whose
                        ' ped no longer exists.
                        If Now.Subtract(_trackedEntries(i).Stamp).TotalMilliseconds > 1000 Then
                            Throw New Exception("")
                        End If
                        If Not Entity.Exists(_trackedEntries(i).Key) Then
                            Throw New Exception("")
                        End If
                    Catch ex As Exception
                        RemoveTimedRecordAt(_trackedEntries, i)
                    End Try
                Next

                Try
                    TrackEntity2(CType(Data, GrabController).Target)
                    TrackEntity2(CType(Handle3, BlipTarget).Target)

                    ' The handle set is emptied as a whole once _lastScan is over a second old, so
                    ' handles are skipped for about that long.
                    If GetIntCount(_trackedHandles) > 0 AndAlso Now.Subtract(_lastScan).TotalMilliseconds > 1000 Then
                        _trackedHandles.Clear()
                    End If

                    ' A capsule whose start and end are both Target.Position sweeps a 2.5 radius
                    ' sphere around Target, ignoring Target itself.
                    Dim hit As RaycastResult = World.RaycastCapsule(Target.Position, Target.Position, 2.5F, IntersectOptions.Everything, Target)
                    Dim hitEntity As Entity = Nothing
                    Dim hitPosition As Vector3 = New Vector3()

                    ' A hit counts only if the entity touches Target or lies within 0.5 of it, and
                    ' sits no lower than 0.5 below Target's origin, which rules out ground beneath
                    ' the feet.
                    If hit.DitHitEntity AndAlso
                        Not hit.HitEntity = Target AndAlso
                        Not IsNothing(hit.HitEntity) AndAlso
                        (hit.HitEntity.IsTouching(Target) OrElse hit.HitCoords.DistanceTo(Target.Position) < 0.5) AndAlso
                        hit.HitCoords.Z > Target.Position.Z - 0.5 Then
                        hitEntity = hit.HitEntity
                        hitPosition = hit.HitCoords
                    ElseIf PedBehaviorScript.IsAimLocked Then
                        For Each vehicle As Vehicle In World.GetNearbyVehicles(Target.Position, 10.0F)
                            Try
                                If Entity.Exists(vehicle) AndAlso
                                    vehicle.IsTouching(Target) AndAlso
                                    (IsActive2 OrElse Target.GetBoneCoord(Bone.SKEL_R_Foot).Z < vehicle.Position.Z) Then
                                    hitEntity = vehicle
                                    hitPosition = Target.Position
                                    Exit For
                                End If
                            Catch ex As Exception
                            End Try
                        Next
                    End If

                    ' An entity is ignored only while it is one of the held entities and the grab
                    ' controller is also busy; once the grab goes idle it can be pushed like
                    ' anything else.
                    If Entity.Exists(hitEntity) AndAlso
                        Not ((hitEntity = CachedEntity OrElse
                              (SecondaryHandle IsNot Nothing AndAlso CType(SecondaryHandle, StateBase).HeldEntity = hitEntity) OrElse
                              (LastAnchor IsNot Nothing AndAlso CType(LastAnchor, StateBase).HeldEntity = hitEntity)) AndAlso
                             IsGrabActive()) Then

                        If [Function].Call(Of Boolean)(Hash.IS_ENTITY_A_PED, hitEntity) AndAlso hitEntity.Health > 300 Then
                            Return
                        End If
                        If IsExcluded(hitEntity) Then
                            Return
                        End If
                        If _trackedHandles.Contains(hitEntity.Handle) Then
                            Return
                        End If
                        ' Skips weak contact. When Target moves slower than 5, the hit entity must
                        ' be faster than 5 and not heading away; a speed of (6,0,0) with Target at
                        ' direction (-1,0,0) gives a vector sum of length 0, which is below 0.5,
                        ' so it is skipped.
                        If Target.Velocity.Length() < 5 AndAlso
                            (hitEntity.Velocity.Length() < 5 OrElse
                             (Vector3.Normalize(hitEntity.Velocity) + Vector3.Normalize(Target.Position - hitEntity.Position)).Length() < 0.5) Then
                            Return
                        End If

                        Dim force As Double = 1
                        If [Function].Call(Of Boolean)(Hash.IS_ENTITY_A_PED, hitEntity) Then
                            If PedForce <= 0 Then
                                Return
                            End If
                            If CBool(IsPedTracked(DirectCast(hitEntity, Ped))) Then
                                Return
                            End If
                            ' Peds get a quarter of KnockbackForce and are recorded in
                            ' _trackedEntries, so the same ped is not knocked again while its
                            ' record lasts.
                            force = PedForce * 0.25
                            Dim record As PedRecord = New PedRecord()
                            record.Key = DirectCast(hitEntity, Ped)
                            _trackedEntries.Add(record)
                        Else
                            If ObjectForce <= 0 Then
                                Return
                            End If
                            force = ObjectForce
                        End If

                        Dim entityVelocity As Vector3 = hitEntity.Velocity
                        Dim pushVelocity As Vector3 = Target.Velocity
                        ' Both factors are clamped to 0.1..1. With the entity at 10 and Target at
                        ' 30, spin = min(0.5, 1.5) = 0.5 and lift = min(0.5, 0.6) = 0.5.
                        Dim spin As Double = System.Math.Max(0.1, System.Math.Min(1.0F, System.Math.Min(entityVelocity.Length() / 20.0F, pushVelocity.Length() / 20.0F)))
                        Dim lift As Double = System.Math.Max(0.1, System.Math.Min(1.0F, System.Math.Min(entityVelocity.Length() / 20.0F, pushVelocity.Length() / 50.0F)))
                        Dim rotation As Double = spin

                        ' Below 0.2 no push happens: a vehicle is only damaged at Target, and
                        ' Target ragdolls if the vehicle is faster than 10.
                        If Distance3 < 0.2 Then
                            If [Function].Call(Of Boolean)(Hash.IS_ENTITY_A_VEHICLE, hitEntity) Then
                                If entityVelocity.Length() > 10 Then
                                    Game.Animation.Ragdoll(Target, 1000, 1000, Game.Animation.TRagdollType.try_toStand, True, True, False)
                                End If
                                Game.Animation.DamageVehicle(DirectCast(hitEntity, Vehicle), Target.Position, 150, 150, 0, 1, 0.2)
                            End If
                            Return
                        End If

                        ' Target drives the push when it moves faster than 1 or is frozen. The
                        ' push is raised to at least 10 (20 when frozen), and lift drops to 0.1 in
                        ' that case.
                        If pushVelocity.Length() > 1 OrElse IsFrozen Then
                            If pushVelocity.Length() < 10 Then
                                pushVelocity = Vector3.Normalize(pushVelocity) * 10.0F
                                lift = 0.1
                                If IsFrozen Then
                                    pushVelocity = pushVelocity * 2.0F
                                End If
                            End If
                            ' The push direction is blended toward the line from Target to the
                            ' entity with weight 1.5, and the speed is raised by half. Moving at
                            ' 10 straight at the entity gives direction (1,0,0) and speed 15.
                            pushVelocity = Vector3.Normalize(Vector3.Normalize(pushVelocity) + Vector3.Normalize(hitEntity.Position - Target.Position) * 1.5F) * pushVelocity.Length() * 1.5F

                            If [Function].Call(Of Boolean)(Hash.IS_ENTITY_A_PED, hitEntity) Then
                                lift = 0
                                rotation = 0
                                If HasEntry(hitEntity) Then
                                    FindEntry(hitEntity).Release()
                                End If
                                Game.Animation.Ragdoll(DirectCast(hitEntity, Ped), 1000, 1000, Game.Animation.TRagdollType.try_toStand, True, True, False)
                            ElseIf [Function].Call(Of Boolean)(Hash.IS_ENTITY_A_VEHICLE, hitEntity) Then
                                Game.Animation.DamageVehicle(DirectCast(hitEntity, Vehicle), hitPosition, 125, 125, 0, 1, 0.2)
                            Else
                                ' Other entities such as objects get the push added straight to
                                ' their velocity. If they remain at rest, a small explosion near
                                ' them jolts them instead.
                                hitEntity.Velocity += pushVelocity
                                If hitEntity.Velocity.Length() = 0 Then
                                    Game.Animation.AddExplosion(hitEntity.Position.Around(0.25F), Game.Animation.TExplosionType.Tanker, 0.5, 0, False, False, Nothing)
                                End If
                                ' Hitting something attached to, or within 1 of, a convoy member's
                                ' ped releases that member and ends the tick before any force is
                                ' applied.
                                For Each member As ConvoyMember In PedBehaviorScript.ConvoyMembers
                                    If hitEntity.IsAttachedTo(member.Ped) OrElse hitEntity.GetOffsetInWorldCoords(New Vector3()).DistanceTo(member.Ped.Position) < 1.0F Then
                                        member.Release()
                                        Return
                                    End If
                                Next
                            End If
                        Else
                            ' In this branch Target is slow, so the entity's own motion is turned
                            ' back on it. A vehicle also starts the 500 ms pin on Target.
                            If [Function].Call(Of Boolean)(Hash.IS_ENTITY_A_VEHICLE, hitEntity) Then
                                _lockTime = Now
                                _lockPosition = Target.Position
                            End If
                            pushVelocity = hitEntity.Velocity * -1.0F
                            If pushVelocity.Length() < 10 Then
                                pushVelocity = Vector3.Normalize(pushVelocity) * 10.0F
                                lift = 0.1
                            End If
                            pushVelocity = Vector3.Normalize(Vector3.Normalize(pushVelocity) + Vector3.Normalize(hitEntity.Position - Target.Position) * 1.5F) * pushVelocity.Length() * 1.5F

                            If [Function].Call(Of Boolean)(Hash.IS_ENTITY_A_VEHICLE, hitEntity) Then
                                Game.Animation.DamageVehicle(DirectCast(hitEntity, Vehicle), hitPosition, 125, 125, 0, 1, 0.2)
                            ElseIf [Function].Call(Of Boolean)(Hash.IS_ENTITY_AN_OBJECT, hitEntity) Then
                                hitEntity.Velocity += pushVelocity * CSng(force)
                                If hitEntity.Velocity.Length() = 0 Then
                                    Game.Animation.AddExplosion(hitEntity.Position.Around(0.25F), Game.Animation.TExplosionType.Tanker, 0.5, 0, False, False, Nothing)
                                End If
                                For Each member As ConvoyMember In PedBehaviorScript.ConvoyMembers
                                    If hitEntity.IsAttachedTo(member.Ped) OrElse hitEntity.GetOffsetInWorldCoords(New Vector3()).DistanceTo(member.Ped.Position) < 1.0F Then
                                        member.Release()
                                        Return
                                    End If
                                Next
                            Else
                                ' Peds get no lift or spin; a ped that belongs to the convoy is
                                ' released instead of pushed.
                                lift = 0
                                rotation = 0
                                For Each member As ConvoyMember In PedBehaviorScript.ConvoyMembers
                                    If hitEntity = member.Ped Then
                                        member.Release()
                                        Return
                                    End If
                                Next
                            End If
                        End If

                        If hitEntity.Velocity.Length() > 0 Then
                            ResetPedTasks()
                        End If

                        ' Vehicles on all wheels are brought to rest first, so that the force
                        ' below sets their new motion from zero.
                        If [Function].Call(Of Boolean)(Hash.IS_ENTITY_A_VEHICLE, hitEntity) AndAlso DirectCast(hitEntity, Vehicle).IsOnAllWheels Then
                            StopEntity(hitEntity, 0, 0, 0)
                        End If

                        ' For fast hits on bikes, quads and bicycles, the occupants are copied
                        ' before ejection because they leave the vehicle's list. Each rider is
                        ' ragdolled for 2000 ms and thrown with the same push.
                        If spin > 0.8 AndAlso (hitEntity.Model.IsBike OrElse hitEntity.Model.IsBicycle OrElse hitEntity.Model.IsQuadbike) Then
                            Dim occupants As List(Of Ped) = New List(Of Ped)()
                            occupants.AddRange(DirectCast(hitEntity, Vehicle).Occupants)
                            EjectOccupants(DirectCast(hitEntity, Vehicle), Nothing, CType(0, WeaponHash), True)
                            For Each occupant As Ped In occupants
                                Try
                                    Game.Animation.Ragdoll(occupant, 2000, 2000, Game.Animation.TRagdollType.try_toStand, True, True, False)
                                    occupant.Velocity = pushVelocity * CSng(force)
                                    occupant.ApplyForce((pushVelocity + Vector3.WorldUp * 15.0F * CSng(lift)) * CSng(force), (Vector3.RandomXYZ() + Vector3.RandomXY()) * CSng(rotation))
                                Catch ex As Exception
                                End Try
                            Next
                        End If

                        ' The upward part is 15 times lift, so lift 0.1 adds 1.5. The result is
                        ' scaled by the chosen force and by ComputeWeight, and the torque is
                        ' random, scaled by rotation.
                        hitEntity.ApplyForce((pushVelocity + Vector3.WorldUp * 15.0F * CSng(lift)) * CSng(force) * CSng(ComputeWeight()), (Vector3.RandomXYZ() + Vector3.RandomXY()) * CSng(rotation))

                        ' Fast car contacts hand the car to VehicleAttacher; if Target is nearly
                        ' still, it is also pinned.
                        If [Function].Call(Of Boolean)(Hash.IS_ENTITY_A_VEHICLE, hitEntity) AndAlso
                            hitEntity.Model.IsCar AndAlso
                            (hitEntity.Velocity.Length() > 5 OrElse Target.Velocity.Length() > 20) Then
                            VehicleAttacher.Attach(PedBehaviorScript.SharedBuffer, hitEntity, Target, False, False, Nothing, VehicleAttacher.DefaultTarget)
                            If Target.Velocity.Length() < 5 Then
                                _lockTime = Now
                                _lockPosition = Target.Position
                            End If
                        End If
                    End If

                    ' The pin acts as a spring: an offset of 0.3 from _lockPosition gives a
                    ' velocity of 3 back toward it. Any failure in the tick is swallowed, so one
                    ' bad entity cannot stop later ticks.
                    If Now.Subtract(_lockTime).TotalMilliseconds < 500 Then
                        Target.Velocity = (_lockPosition - Target.Position) * 10.0F
                    End If
                Catch ex As Exception
                End Try
            End Sub

            ''' <summary>Peds are pushed with the preset's knockback force, other entities with its push force.</summary>
            Private ReadOnly Property PedForce As Double
                Get
                    Return CType(Config, PedSettings).KnockbackForce
                End Get
            End Property

            ''' <summary>
            ''' Force factor for non-ped entities, read from PushForce of the PedSettings preset;
            ''' zero or less turns off pushing them.
            ''' </summary>
            Private ReadOnly Property ObjectForce As Double
                Get
                    Return CType(Config, PedSettings).PushForce
                End Get
            End Property

            ''' <summary>True while the grab controller holds something.</summary>
            Private Function IsGrabActive() As Boolean
                Return Not CType(Data, GrabController).IsIdle()
            End Function

            ''' <summary>
            ''' RunPursuit uses this to leave entities in IgnoredEntities untouched.
            ''' </summary>
            Friend Function IsExcluded(ent As Entity) As Boolean
                Return IgnoredEntities.Contains(ent)
            End Function

            ''' <summary>
            ''' Sets velocity to the given components; RunPursuit passes zeros to halt a vehicle.
            ''' </summary>
            Private Sub StopEntity(ent As Entity, x As Single, y As Single, z As Single)
                ent.Velocity = New Vector3(x, y, z)
            End Sub

            ''' <summary>Knocks every occupant off (or out of) the vehicle.</summary>
            Private Sub EjectOccupants(vehicle As Vehicle, attacker As Ped, weapon As WeaponHash, knockOff As Boolean)
                ' With knockOff set, each occupant gets the raw native call; otherwise each
                ' occupant is tasked to leave the vehicle.
                For Each occupant As Ped In vehicle.Occupants
                    If knockOff Then
                        [Function].Call(CType(&H45BBCBA77C29A841UL, Hash), occupant)
                    Else
                        occupant.Task.LeaveVehicle(vehicle, False)
                    End If
                Next
            End Sub

        End Class

    End Class
End Namespace
