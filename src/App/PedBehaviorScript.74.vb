' Detonates the approach task's charge at the target's right hand and throws everything nearby
' away from the target. Detonate first passes a readiness gate, syncs _elapsed from Speed and
' drops any aimed held entity. It then draws ground effects and scorch decals when the hand is
' close to the ground. Unless the distance and state checks say to stop, it sets off a tanker
' explosion and collects props, vehicles and peds around the target. Each collected entity then
' gets a ragdoll, damage or a push, with vehicle occupants pushed along with their vehicle.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Friend Class ApproachPedTask
                Inherits StateBase

                ''' <summary>
                ''' Uses fields shared with the rest of the task: _elapsed, _isAiming, _canDetonate,
                ''' _target and HeldEntity, plus the Speed, Height and Radius values. _elapsed
                ''' scales effect sizes, the blast radius and the force, so it must be set before
                ''' anything below reads it.
                ''' </summary>
                Public Sub Detonate()
                    Dim entityPosition As GTA.Math.Vector3

                    ' Nothing happens, not even clearing _isAiming, until ModelLoader.iks reports
                    ' the model as ready.
                    Dim isReady As Boolean = ModelLoader.iks(ModelLoader.ikm)
                    If Not isReady Then
                        Return
                    End If

                    ' A zero or negative Speed leaves _elapsed at whatever value it already had.
                    If Speed > 0 Then
                        _elapsed = Speed
                    End If

                    ' The held entity is handed to EntityCleanup only while aiming and only when
                    ' it passes the entity check. _isAiming is cleared in every case, so a second
                    ' call cannot remove it again.
                    Dim removeHeld As Boolean = _isAiming AndAlso EntityChecker.iio(CType(HeldEntity, GTA.Entity), EntityChecker.iie)
                    If removeHeld Then
                        EntityCleanup.jjg(HeldEntity, EntityCleanup.jjc)
                    End If
                    _isAiming = False

                    ' The hand bone position is the centre for the effects and decals, and for the
                    ' explosion and the vehicle push below. Entity searches and distances use the
                    ' target's own position instead.
                    Dim handPosition As GTA.Math.Vector3 = BoneReader.jmi(_target, GTA.Bone.SKEL_R_Hand, BoneReader.jmh)
                    Dim groundPosition As GTA.Math.Vector3 = VectorMath.iyt(VectorOps.isl(handPosition, VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), VectorMath.iyq)
                    ' The hand counts as near the ground when MathUtil3.jwt of the height gap to
                    ' groundPosition is below 1.0. onGround is a copy of this result, so the
                    ' effects and the explosion check below always agree.
                    Dim nearGround As Boolean = MathUtil3.jwt(groundPosition.Z - handPosition.Z, MathUtil3.jws) < 1.0F
                    Dim onGround As Boolean = nearGround

                    ' Snapping Z to the ground height makes the effects, the decals and the later
                    ' explosion point sit on the ground rather than at hand height.
                    If onGround Then
                        handPosition.Z = groundPosition.Z
                        Dim angle As Double = 0
                        ' The angle steps 0, 45, ..., 360 because the loop stops only once it is
                        ' above 360. That makes nine effect spawns, and the first and last face
                        ' the same way. Each is scaled by 3 * _elapsed.
                        Do
                            ExplosionSpawner.izz(CType(Game.Animation.EffectAnchor, GTA.Entity), TextTable.iaj(20726, TextTable.iag), TextTable.iaj(20754, TextTable.iag), VectorMath.iyt(VectorOps.isl(handPosition, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 0.15F, FloatMath.ise), VectorOps.isj), VectorMath.iyp), New GTA.Math.Vector3(90.0F, CSng(angle), 0.0F), 3 * _elapsed, 1, ExplosionSpawner.izy)
                            angle += 45
                        Loop Until angle > 360
                        ' Decal sizes follow _elapsed. With _elapsed = 1 the burn decal is 2 by 2
                        ' and both bang decals are 2.5 by 2.5.
                        DecalEmitter.juf(handPosition, Game.Animation.TDecalTypes.burn4, 2 * _elapsed, 2 * _elapsed, 20, 1, 0.1, 0.1, 0.1, DecalEmitter.jue)
                        DecalEmitter.juf(handPosition, Game.Animation.TDecalTypes.bang_concrete_bang, 2.5 * _elapsed, 2.5 * _elapsed, 20, 1, 0.1, 0.1, 0.1, DecalEmitter.jue)
                        DecalEmitter.juf(handPosition, Game.Animation.TDecalTypes.bang_concrete_bang2, 2.5 * _elapsed, 2.5 * _elapsed, 20, 1, 0.1, 0.1, 0.1, DecalEmitter.jue)
                        ' A second effect, offset 0.25 rather than 0.15, is spawned with no
                        ' rotation at 4 * _elapsed.
                        ExplosionSpawner.izz(CType(Game.Animation.EffectAnchor, GTA.Entity), TextTable.iaj(51876, TextTable.iag), TextTable.iaj(20754, TextTable.iag), VectorMath.iyt(VectorOps.isl(handPosition, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 0.25F, FloatMath.ise), VectorOps.isj), VectorMath.iyp), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 4 * _elapsed, 1, ExplosionSpawner.izy)
                    End If

                    ' The explosion goes ahead when the hand is near the ground, when IsActive2 is
                    ' off, or when _canDetonate is set. Otherwise it goes ahead only if the held
                    ' entity passes the check and lies within 2.0 of the target.
                    Dim shouldSkip As Boolean
                    If nearGround OrElse Not CType(Context, PedContext).IsActive2 OrElse _canDetonate Then
                        shouldSkip = False
                    ElseIf Not EntityChecker.iio(CType(HeldEntity, GTA.Entity), EntityChecker.iie) Then
                        shouldSkip = True
                    Else
                        entityPosition = PositionReader.iib(HeldEntity, PositionReader.iht)
                        shouldSkip = DistanceCalc.iir(entityPosition, PositionReader.iib(_target, PositionReader.iht), DistanceCalc.iip) > 2.0F
                    End If
                    If shouldSkip Then
                        Return
                    End If

                    ' Passes _target as the entity argument of the explosion, at the same 0.25
                    ' offset from handPosition used by the second effect.
                    ExplosionMaker.jad(VectorOps.isl(handPosition, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 0.25F, FloatMath.ise), VectorOps.isj), Game.Animation.TExplosionType.Tanker, 0.1, 1, False, True, CType(_target, GTA.Entity), ExplosionMaker.jac)

                    Dim affected As New List(Of GTA.Entity)()
                    ' Example: _elapsed = 1 and Height = 1 give a radius of 7. Vehicles and peds
                    ' are searched within 7, and props only within 0.4 of that, which is 2.8.
                    Dim blastRadius As Double = 7 * _elapsed * Height

                    ' Each candidate is tested inside its own Try, so one entity that throws is
                    ' logged and the search goes on with the rest.
                    Dim props As GTA.Prop() = PropSearch.jqp(PositionReader.iib(_target, PositionReader.iht), CSng(blastRadius * 0.4), PropSearch.jqo)
                    For propIndex As Integer = 0 To props.Length - 1
                        Dim prop As GTA.Entity = props(propIndex)
                        Try
                            Dim include As Boolean = EntityChecker.iio(prop, EntityChecker.iie) AndAlso Not PedQuery.jpn(prop, PedQuery.jov)
                            If include Then
                                affected.Add(prop)
                            End If
                        Catch ex As Exception
                            ErrorLogger.iit(ex, ErrorLogger.iis)
                            Diagnostics2.iad(Diagnostics2.hzn)
                        End Try
                    Next

                    ' Vehicles use the same two filters as props.
                    Dim vehicles As GTA.Vehicle() = VehicleSearch.jqn(PositionReader.iib(_target, PositionReader.iht), CSng(blastRadius), VehicleSearch.jqm)
                    For vehicleIndex As Integer = 0 To vehicles.Length - 1
                        Dim vehicle As GTA.Entity = vehicles(vehicleIndex)
                        Try
                            Dim include As Boolean = EntityChecker.iio(vehicle, EntityChecker.iie) AndAlso Not PedQuery.jpn(vehicle, PedQuery.jov)
                            If include Then
                                affected.Add(vehicle)
                            End If
                        Catch ex As Exception
                            ErrorLogger.iit(ex, ErrorLogger.iis)
                            Diagnostics2.iad(Diagnostics2.hzn)
                        End Try
                    Next

                    ' Peds also drop the target itself and any ped for which ActionCheck.jev is
                    ' true.
                    Dim peds As GTA.Ped() = NearbyPedFinder.imk(PositionReader.iib(_target, PositionReader.iht), CSng(blastRadius), NearbyPedFinder.imj)
                    For pedIndex As Integer = 0 To peds.Length - 1
                        Dim ped As GTA.Entity = peds(pedIndex)
                        Try
                            Dim include As Boolean = EntityChecker.iio(ped, EntityChecker.iie) AndAlso Not EntityComparer.imp(ped, CType(_target, GTA.Entity), EntityComparer.iml) AndAlso Not PedQuery.jpn(ped, PedQuery.jov) AndAlso Not ActionCheck.jev(CType(ped, GTA.Ped), ActionCheck.jeg)
                            If include Then
                                affected.Add(ped)
                            End If
                        Catch ex As Exception
                            ErrorLogger.iit(ex, ErrorLogger.iis)
                            Diagnostics2.iad(Diagnostics2.hzn)
                        End Try
                    Next

                    ' The held entity can lie outside every search radius, so it is added on its
                    ' own when it passes the check. The key lookup in jos stops it being added
                    ' twice.
                    Dim addHeld As Boolean = EntityChecker.iio(CType(HeldEntity, GTA.Entity), EntityChecker.iie) AndAlso Not EntityListQuery.jos(affected, EntityKeys.jcr(HeldEntity, EntityKeys.jbx), EntityListQuery.jor)
                    If addHeld Then
                        affected.Add(CType(HeldEntity, GTA.Entity))
                    End If

                    ' Every affected entity is handled in its own Try, so a failure on one entity
                    ' skips only that entity and its occupants.
                    For Each entity As GTA.Entity In affected
                        Try
                            entityPosition = PositionReader.iib(entity, PositionReader.iht)
                            ' The inner term is 1 - distance / blastRadius. At distance 3.5 with
                            ' radius 7 it is 0.5, and it is combined with 1.0 and 0.1 through
                            ' MathUtil.igm. The held entity is then forced to 1.
                            Dim falloff As Double = MathUtil.igm(0.1, MathUtil.igm(1.0, 1.0 - DistanceCalc.iir(entityPosition, PositionReader.iib(_target, PositionReader.iht), DistanceCalc.iip) / blastRadius, MathUtil.igj), MathUtil.igi)

                            Dim isHeld As Boolean = EntityComparer.imp(entity, CType(HeldEntity, GTA.Entity), EntityComparer.iml)
                            If isHeld Then
                                falloff = 1
                            End If

                            ' The direction comes from the entity and target positions through
                            ' VectorOps and VectorMath. Adding 0.1 to Z tilts every push slightly
                            ' upward.
                            Dim direction As GTA.Math.Vector3 = VectorMath.iyt(VectorOps.isl(PositionReader.iib(entity, PositionReader.iht), PositionReader.iib(_target, PositionReader.iht), VectorOps.isk), VectorMath.iyo)
                            Dim forceScale As Double = 1
                            Dim occupants As New List(Of GTA.Ped)()
                            direction.Z += 0.1

                            ' Peds are ragdolled for 2000. Their damage is AccessoryIndex times
                            ' falloff when the task is inactive and HairIndex times falloff when
                            ' active, truncated through Fix. Falloff affects nothing else in this
                            ' loop.
                            Dim isPed As Boolean = EntityChecker.iio(entity, EntityChecker.iig)
                            If isPed Then
                                PedRagdoll.jge(CType(entity, GTA.Ped), 2000, 2000, Game.Animation.TRagdollType.arms_windMill, True, True, False, PedRagdoll.jgd)
                                Dim isInactive As Boolean = Not IsActive
                                If isInactive Then
                                    PedDamage.kmy(Context, CType(entity, GTA.Ped), CInt(Fix(MathUtil2.igt(CType(CType(Context, PedContext).Config, PedSettings).AccessoryIndex * falloff, MathUtil2.ign))), Nothing, True, -1, PedDamage.kmw)
                                Else
                                    PedDamage.kmy(Context, CType(entity, GTA.Ped), CInt(Fix(MathUtil2.igt(CType(CType(Context, PedContext).Config, PedSettings).HairIndex * falloff, MathUtil2.ign))), Nothing, True, -1, PedDamage.kmw)
                                End If
                            Else
                                Dim isVehicle As Boolean = EntityChecker.iio(entity, EntityChecker.iih)
                                If isVehicle Then
                                    ' Occupants are gathered from the vehicle relative to
                                    ' handPosition and receive the vehicle's own force below.
                                    occupants.AddRange(CType(Holder33.ltg(CType(entity, GTA.Vehicle), handPosition, 200, 200, 0, 1, 0.2, True, True, Holder33.Holder33Slot01), IEnumerable(Of GTA.Ped)))
                                    Dim isHeldVehicle As Boolean = EntityComparer.imp(entity, CType(HeldEntity, GTA.Entity), EntityComparer.iml)
                                    ' Other vehicles get 0.65 of the push. The held vehicle gets
                                    ' 1.1 and an extra 0.2 of lift.
                                    If Not isHeldVehicle Then
                                        forceScale = 0.65
                                    Else
                                        forceScale = 1.1
                                        direction.Z += 0.2
                                    End If
                                End If
                            End If

                            ' When the held entity's ray test against the map succeeds, its push
                            ' is aimed downward at Z = -0.7 with scale 1.1. This overrides any
                            ' lift added above.
                            Dim pinnedToGround As Boolean = EntityComparer.imp(entity, CType(HeldEntity, GTA.Entity), EntityComparer.iml) AndAlso RayCaster.kch(CType(HeldEntity, GTA.Entity), 2, GTA.IntersectOptions.Map, 0.5, False, RayCaster.kcg)
                            If pinnedToGround Then
                                direction.Z = -0.7F
                                forceScale = 1.1
                            End If

                            ' Drawer.kly gets the direction scaled by 10, separately from the
                            ' force.
                            Drawer.kly(entity, FloatMath.isf(direction, 10.0F, FloatMath.ise), VectorOps.isl(VectorFactory.imi(VectorFactory.imf), VectorFactory.imi(VectorFactory.img), VectorOps.isj), Drawer.klx)
                            ' The direction goes through FloatMath.isf four times with 25,
                            ' _elapsed, forceScale and Radius, in that order. Falloff plays no
                            ' part in it.
                            Dim force As GTA.Math.Vector3 = FloatMath.isf(FloatMath.isf(FloatMath.isf(FloatMath.isf(direction, 25.0F, FloatMath.ise), CSng(_elapsed), FloatMath.ise), CSng(forceScale), FloatMath.ise), CSng(Radius), FloatMath.ise)

                            Dim attachment As Game.Animation.AttachmentData = AttachmentFactory.khp(entity, force, 500, GTA.Bone.SKEL_ROOT, "", AttachmentFactory.kho)
                            ' The attachment is flagged when the force measure from
                            ' VectorDistance2.jqe exceeds AttackCount. ChargeTime and ComboIndex
                            ' are copied from the same settings.
                            attachment.IsOverThreshold = VectorDistance2.jqe(force, VectorDistance2.jqd) > CType(CType(Context, PedContext).Config, PedSettings).AttackCount
                            attachment.Charge = CType(CType(Context, PedContext).Config, PedSettings).ChargeTime
                            attachment.Combo = CType(CType(Context, PedContext).Config, PedSettings).ComboIndex
                            attachment = Nothing

                            ' Occupants are ragdolled and given the same force and settings as
                            ' their vehicle. Peds and non-vehicles have an empty occupant list, so
                            ' this loop does nothing for them.
                            For Each occupant As GTA.Ped In occupants
                                PedRagdoll.jge(occupant, 2000, 2000, Game.Animation.TRagdollType.arms_windMill, True, True, False, PedRagdoll.jgd)
                                Drawer.kly(occupant, FloatMath.isf(direction, 10.0F, FloatMath.ise), VectorOps.isl(VectorFactory.imi(VectorFactory.imf), VectorFactory.imi(VectorFactory.img), VectorOps.isj), Drawer.klx)
                                Dim occupantAttachment As Game.Animation.AttachmentData = AttachmentFactory.khp(occupant, force, 500, GTA.Bone.SKEL_ROOT, "", AttachmentFactory.kho)
                                occupantAttachment.IsOverThreshold = VectorDistance2.jqe(force, VectorDistance2.jqd) > CType(CType(Context, PedContext).Config, PedSettings).AttackCount
                                occupantAttachment.Charge = CType(CType(Context, PedContext).Config, PedSettings).ChargeTime
                                occupantAttachment.Combo = CType(CType(Context, PedContext).Config, PedSettings).ComboIndex
                                occupantAttachment = Nothing
                            Next
                        Catch ex As Exception
                            ' Errors are logged and then passed to Diagnostics2 before moving on
                            ' to the next entity.
                            ErrorLogger.iit(ex, ErrorLogger.iis)
                            Diagnostics2.iad(Diagnostics2.hzn)
                        End Try
                    Next
                End Sub
            End Class
        End Class

    End Class
End Namespace
