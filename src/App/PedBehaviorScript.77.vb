' Plays a hand-anchored blast for the ped's target and throws back everything nearby. It works out
' a blast size, then draws ground effects and decals when the right hand is close to the ground.
' The blast itself and the gathering of props, vehicles and peds only go ahead when the guard
' before them lets it through. Each gathered entity then gets a push scaled by distance, kind and
' settings, and its vehicle's riders share that push. The size, the search radii and the damage
' all scale from the same blast size, so changing its range changes every stage.
Imports System.Runtime.CompilerServices

Imports GTA
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class PedContext

        Partial Friend Class ActivePedState
            Inherits StateBase


            ''' <summary>
            ''' The method is kept out of inlining so it stays a separate frame. It returns early
            ''' when the model check fails, and otherwise runs its stages in order: size, ground
            ''' effects, guard, blast, collection, push.
            ''' </summary>
            <MethodImpl(MethodImplOptions.NoInlining)>
            Public Sub ApplyBlastEffects()
                If Not ModelLoader.iks(ModelLoader.ikm) Then
                    Return
                End If

                'Blast size grows with the time passed, up to 2
                Dim currentTime As DateTime = Clock.iat(Clock.ias)
                ' The elapsed time is measured from _lastCheckTime, so the size depends on how
                ' long ago that field was last set.
                Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _lastCheckTime, TimeMath.iau)
                ' The elapsed span's millisecond figure is divided by 1000. For example, 1500 ms
                ' gives 1.5, while 3000 ms gives 3 and is held at 2.
                Dim blastSize As Double = MathUtil.igm(2.0, TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) / 1000.0, MathUtil.igj)

                ' A positive MinRange replaces the time-based size outright.
                If MinRange > 0.0 Then
                    blastSize = MinRange
                End If
                ' This check comes last, so an active state always wins and fixes the size at
                ' 0.35, whatever the time or MinRange.
                If _isActive Then
                    blastSize = 0.35
                End If

                Dim handPos As Vector3 = BoneReader.jmi(_target, Bone.SKEL_R_Hand, BoneReader.jmh)
                ' The ground point is found from the hand position moved by a fixed offset vector.
                Dim groundPos As Vector3 = VectorMath.iyt(VectorOps.isl(handPos, VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), VectorMath.iyq)
                ' The blast counts as near ground when the vertical gap from hand to ground,
                ' passed through jwt, is under 1 unit.
                Dim nearGround As Boolean = MathUtil3.jwt(groundPos.Z - handPos.Z, MathUtil3.jws) < 1.0F

                'Ground effects
                If nearGround Then
                    ' The hand Z is snapped to ground level, so every later effect, decal, blast
                    ' and the vehicle probe use the ground point.
                    handPos.Z = groundPos.Z
                    ' The bounds are inclusive, so 0 and 360 both run, giving 9 effects in a ring.
                    ' Each is tilted 90 degrees and turned by the loop angle.
                    For angle As Double = 0.0 To 360.0 Step 45.0
                        ExplosionSpawner.izz(DirectCast(Game.Animation.EffectAnchor, Entity), HashLookup.iaj(20726, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), VectorMath.iyt(VectorOps.isl(handPos, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 0.15F, FloatMath.ise), VectorOps.isj), VectorMath.iyp), New Vector3(90.0F, CSng(angle), 0.0F), 5.0 * blastSize, 1.0, ExplosionSpawner.izy)
                    Next

                    ' All three decal sizes scale with the blast. A size of 2 gives 4 units for
                    ' the burn and 5 units for each concrete mark.
                    DecalEmitter.juf(handPos, Game.Animation.TDecalTypes.burn4, 2.0 * blastSize, 2.0 * blastSize, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.jue)
                    DecalEmitter.juf(handPos, Game.Animation.TDecalTypes.bang_concrete_bang, 2.5 * blastSize, 2.5 * blastSize, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.jue)
                    DecalEmitter.juf(handPos, Game.Animation.TDecalTypes.bang_concrete_bang2, 2.5 * blastSize, 2.5 * blastSize, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.jue)

                    ' The scale is 3*(blastSize-0.25). The active-state size of 0.35 gives 0.3,
                    ' and the full size of 2 gives 5.25.
                    ExplosionSpawner.izz(DirectCast(Game.Animation.EffectAnchor, Entity), HashLookup.iaj(51876, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), VectorMath.iyt(VectorOps.isl(handPos, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 0.25F, FloatMath.ise), VectorOps.isj), VectorMath.iyp), New Vector3(0.0F, 0.0F, 0.0F), 3.0 * (blastSize - 0.25), 1.0, ExplosionSpawner.izy)

                    ' This extra effect needs a size above 1, so it never plays while _isActive
                    ' forces 0.35.
                    If blastSize > 1.0 Then
                        ExplosionSpawner.izz(DirectCast(Game.Animation.EffectAnchor, Entity), HashLookup.iaj(51906, HashLookup.iag), HashLookup.iaj(50148, HashLookup.iag), VectorMath.iyt(VectorOps.isl(handPos, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 0.25F, FloatMath.ise), VectorOps.isj), VectorMath.iyp), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * (blastSize - 0.25), 1.0, ExplosionSpawner.izy)
                    End If
                End If

                ' Away from the ground, the method stops when IsActive2 is set, _isArmed is false,
                ' and the held entity either fails its check or is more than 2 units from the
                ' target. The blast and the pushes below run only when one of those conditions
                ' fails.
                If Not nearGround AndAlso DirectCast(Context, PedContext).IsActive2 AndAlso Not _isArmed AndAlso (Not EntityChecks.iio(DirectCast(HeldEntity, Entity), EntityChecks.iie) OrElse VectorDistance.iir(EntityPosition.iib(HeldEntity, EntityPosition.iht), EntityPosition.iib(_target, EntityPosition.iht), VectorDistance.iip) > 2.0F) Then
                    Return
                End If

                'The blast itself
                nc.jad(VectorOps.isl(handPos, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 0.25F, FloatMath.ise), VectorOps.isj), Game.Animation.TExplosionType.Tanker, 0.1, 1.0, False, True, DirectCast(_target, Entity), nc.jac)
                ya.klo(DirectCast(Game.Animation.EffectAnchor, Entity), HashLookup.iaj(53044, HashLookup.iag), HashLookup.iaj(12836, HashLookup.iag), VectorMath.iyt(VectorOps.isl(handPos, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 0.25F, FloatMath.ise), VectorOps.isj), VectorMath.iyp), New Vector3(0.0F, 0.0F, 0.0F), 0.25, 1.0, False, 1000, DirectCast(_target, Entity), -1.0, -1.0, True, ya.kln)

                'Collect everything caught in the blast
                Dim affected As New List(Of Entity)

                ' Props are searched within 10*blastSize*BlendWeight of the target, and vehicles
                ' and peds within 25*blastSize*BlendWeight. A size of 2 with BlendWeight 1 gives
                ' 20 and 50 units.
                For Each item As Entity In PropSearch.jqp(EntityPosition.iib(_target, EntityPosition.iht), CSng(10.0 * blastSize * BlendWeight), PropSearch.jqo)
                    Try
                        ' Each candidate is checked on its own inside Try. A failing entity is
                        ' logged and skipped, so it cannot stop the rest of the search.
                        If EntityChecks.iio(item, EntityChecks.iie) AndAlso Not PedQuery.jpn(item, PedQuery.jov) Then
                            affected.Add(item)
                        End If
                    Catch ex As Exception
                        ErrorLogger.iit(ex, ErrorLogger.iis)
                        Diagnostics2.iad(Diagnostics2.hzn)
                    End Try
                Next

                For Each car As Entity In VehicleSearch.jqn(EntityPosition.iib(_target, EntityPosition.iht), CSng(25.0 * blastSize * BlendWeight), VehicleSearch.jqm)
                    Try
                        If EntityChecks.iio(car, EntityChecks.iie) AndAlso Not PedQuery.jpn(car, PedQuery.jov) Then
                            affected.Add(car)
                        End If
                    Catch ex As Exception
                        ErrorLogger.iit(ex, ErrorLogger.iis)
                        Diagnostics2.iad(Diagnostics2.hzn)
                    End Try
                Next

                For Each person As Entity In NearbyPedFinder.imk(EntityPosition.iib(_target, EntityPosition.iht), CSng(25.0 * blastSize * BlendWeight), NearbyPedFinder.imj)
                    Try
                        ' Peds also exclude the target itself and any ped for which the
                        ' ActionCheck test holds.
                        If EntityChecks.iio(person, EntityChecks.iie) AndAlso
                            Not EntityComparer.imp(person, DirectCast(_target, Entity), EntityComparer.iml) AndAlso
                            Not PedQuery.jpn(person, PedQuery.jov) AndAlso
                            Not ActionCheck.jev(DirectCast(person, Ped), ActionCheck.jeg) Then
                            affected.Add(person)
                        End If
                    Catch ex As Exception
                        ErrorLogger.iit(ex, ErrorLogger.iis)
                        Diagnostics2.iad(Diagnostics2.hzn)
                    End Try
                Next

                'Push, ragdoll and damage what was caught
                For Each hit As Entity In affected
                    Try
                        ' Falloff is 1 minus distance/(25*blastSize), held between 0.1 and 1.
                        ' BlendWeight is not in the divisor. With size 2, a hit 25 units away gets
                        ' 0.5, and one 60 units away is lifted to 0.1.
                        Dim falloff As Double = MathUtil.igm(0.1, MathUtil.igm(1.0, 1.0 - VectorDistance.iir(EntityPosition.iib(hit, EntityPosition.iht), EntityPosition.iib(_target, EntityPosition.iht), VectorDistance.iip) / (25.0 * blastSize), MathUtil.igj), MathUtil.igi)
                        ' The direction points from the target toward the hit, so pushes go
                        ' outward.
                        Dim direction As Vector3 = VectorMath.iyt(VectorOps.isl(EntityPosition.iib(hit, EntityPosition.iht), EntityPosition.iib(_target, EntityPosition.iht), VectorOps.isk), VectorMath.iyo)
                        Dim forceScale As Double = 1.0
                        Dim riders As New List(Of Ped)
                        ' Halving Z keeps the push mostly horizontal.
                        direction.Z = CSng(direction.Z * 0.5)

                        If EntityChecks.iio(hit, EntityChecks.iig) Then
                            PedRagdoll.jge(DirectCast(hit, Ped), 2000, 2000, Game.Animation.TRagdollType.arms_windMill, True, True, False, PedRagdoll.jgd)
                            ' Damage is OverlayIndex*(blastSize/2)*falloff, rounded by igt. An
                            ' OverlayIndex of 100 with size 2 and falloff 0.5 gives 50.
                            PedDamage.kmy(Context, DirectCast(hit, Ped), CInt(MathUtil2.igt(DirectCast(DirectCast(Context, PedContext).Config, PedSettings).OverlayIndex * (blastSize / 2.0) * falloff, MathUtil2.ign)), Nothing, True, -1.0, PedDamage.kmw)
                        ElseIf EntityChecks.iio(hit, EntityChecks.iih) Then
                            ' The riders come from the vehicle call using the hand point. They are
                            ' pushed after the vehicle, inside the same Try.
                            riders.AddRange(DirectCast(Holder33.ltg(DirectCast(hit, Vehicle), handPos, 200.0, 200.0, 0.0, 1.0, 0.2, True, True, Holder33.Holder33Slot01), IEnumerable(Of Ped)))
                            ' Vehicles get 0.65 of the force and an extra 0.25 of lift on Z.
                            forceScale = 0.65
                            direction.Z = CSng(direction.Z + 0.25)
                            ' This extra vehicle call needs a size above 1.5 and a matching model.
                            If blastSize > 1.5 AndAlso ModelFilter.jgr(ModelLoader2.ivv(hit, ModelLoader2.ivt), ModelFilter.jgi) Then
                                og.jhi(SharedBuffer, hit, DirectCast(_target, Ped), False, False, Nothing, og.jhh)
                            End If
                        End If

                        ' When the hit is the held entity and its condition holds, it is driven
                        ' straight down at twice the force. This overrides the vehicle settings
                        ' above.
                        If EntityComparer.imp(hit, DirectCast(HeldEntity, Entity), EntityComparer.iml) AndAlso ConditionChecker2.kqq(HeldEntity, ConditionChecker2.kqc) Then
                            direction.Z = -1.0F
                            forceScale = 2.0
                        End If

                        Drawer.kly(hit, FloatMath.isf(direction, 10.0F, FloatMath.ise), VectorOps.isl(VectorFactory.imi(VectorFactory.imf), VectorFactory.imi(VectorFactory.img), VectorOps.isj), Drawer.klx)
                        ' The push is direction*45*blastSize*forceScale*MaxRange. A direction of
                        ' (1,0,0.1) with size 2, forceScale 0.65 and MaxRange 1 gives
                        ' (58.5,0,5.85).
                        Dim push As Vector3 = FloatMath.isf(FloatMath.isf(FloatMath.isf(FloatMath.isf(direction, 45.0F, FloatMath.ise), CSng(blastSize), FloatMath.ise), CSng(forceScale), FloatMath.ise), CSng(MaxRange), FloatMath.ise)

                        Dim attachment As Game.Animation.AttachmentData = AttachmentFactory.khp(hit, push, CInt(MathUtil2.igt(500.0 * ActivityProbe.ktf(Context, hit, ActivityProbe.kte), MathUtil2.ign)), Bone.SKEL_ROOT, "", AttachmentFactory.kho)
                        ' IsOverThreshold compares the push, measured by jqe, against AttackCount
                        ' from the settings.
                        attachment.IsOverThreshold = VectorDistance2.jqe(push, VectorDistance2.jqd) > DirectCast(DirectCast(Context, PedContext).Config, PedSettings).AttackCount
                        attachment.Charge = DirectCast(DirectCast(Context, PedContext).Config, PedSettings).ChargeTime
                        attachment.Combo = DirectCast(DirectCast(Context, PedContext).Config, PedSettings).ComboIndex
                        ' Only the local reference is cleared here; the values are set on the
                        ' record that khp returned.
                        attachment = Nothing

                        'Peds inside a vehicle that was hit
                        For Each rider As Ped In riders
                            PedRagdoll.jge(rider, 2000, 2000, Game.Animation.TRagdollType.arms_windMill, True, True, False, PedRagdoll.jgd)
                            Drawer.kly(rider, FloatMath.isf(direction, 10.0F, FloatMath.ise), VectorOps.isl(VectorFactory.imi(VectorFactory.imf), VectorFactory.imi(VectorFactory.img), VectorOps.isj), Drawer.klx)
                            ' Riders get the vehicle's push, and the duration is computed from the
                            ' vehicle (hit), not from the rider.
                            Dim riderAttachment As Game.Animation.AttachmentData = AttachmentFactory.khp(rider, push, CInt(MathUtil2.igt(500.0 * ActivityProbe.ktf(Context, hit, ActivityProbe.kte), MathUtil2.ign)), Bone.SKEL_ROOT, "", AttachmentFactory.kho)
                            riderAttachment.IsOverThreshold = VectorDistance2.jqe(push, VectorDistance2.jqd) > DirectCast(DirectCast(Context, PedContext).Config, PedSettings).AttackCount
                            riderAttachment.Charge = DirectCast(DirectCast(Context, PedContext).Config, PedSettings).ChargeTime
                            riderAttachment.Combo = DirectCast(DirectCast(Context, PedContext).Config, PedSettings).ComboIndex
                            riderAttachment = Nothing
                        Next
                    Catch ex As Exception
                        ErrorLogger.iit(ex, ErrorLogger.iis)
                        Diagnostics2.iad(Diagnostics2.hzn)
                    End Try
                Next
            End Sub

        End Class

    End Class
End Class
End Namespace
