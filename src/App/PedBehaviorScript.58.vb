' Runs one ped through a timed multi-stage sequence: it is lifted toward a point high above,
' carried away, dropped back over a ground point it finds, and pushed back onto it. RunSequence
' does one step of the stage stored in Level on each call and then returns, so the caller must
' call it again and again for the sequence to progress. The stages share the fields Level, Since,
' Enabled, Anchor, Origin and Tag, plus Offset2 on the parent PedContext. Each stage change
' rewrites Level and resets Since, and elapsed-time checks in the next stage measure from that
' reset.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Public Class PedWatcher

                ''' <summary>
                ''' Stages 1 to 6 run in order. Level 1 waits for two animations. Level 2 pushes the
                ''' ped toward Anchor. Level 3 pushes it along Offset2 for a distance-based time.
                ''' Levels 4 and 5 move it back to Origin. Level 6 waits before ending.
                ''' </summary>
                Public Sub RunSequence()
                    Dim ped As Ped
                    Dim hit As RaycastResult
                    ' Level zero or negative makes the whole call do nothing.
                    If Level > 0 Then
                        ' Parent must be a PedContext and its Target a Ped, or the casts throw.
                        ped = CType(CType(Parent, PedContext).Target, Ped)
                        ' Failing this check ends the sequence through Holder12.lqh with
                        ' Holder12Slot08 before any stage logic runs, which is the same exit used
                        ' by the timeout and by level 6.
                        If Not ActionCheck.jev(ped, ActionCheck.jee) Then
                            Holder12.lqh(Me, Holder12.Holder12Slot08)
                            Return
                        End If
                        ' While the parent is active, this block runs on every call at every
                        ' level, before the timeout check.
                        If CType(Parent, PedContext).IsActive Then
                            If Tag Is Nothing Then
                                Tag = mk.ixy(VectorFactory.imi(VectorFactory.ilr), VectorFactory.imi(VectorFactory.ilx), TimeSource.ixw(TimeSource.ixr), mk.ixx)
                            Else
                                NativeCover.ivn(Tag, ped, NativeCover.ivk)
                                ml.iya(CType(Tag, Camera), ml.ixz)
                                ' A hand shake of amplitude 2.0 is applied only when
                                ' ObjectChecks.iov returns False.
                                If Not ObjectChecks.iov(Tag, ObjectChecks.ion) Then
                                    mz.izx(Tag, GTA.CameraShake.Hand, 2.0F, mz.izw)
                                End If
                            End If
                        End If
                        ' This timeout covers every level except 3, because level 3 times itself
                        ' with waitTime. Example: if level 2 starts at Since and the ped is still
                        ' more than 2.0 from Anchor once the elapsed value passes 3000, the ped
                        ' state is restored and the sequence ends. In level 6 the 1000 check fires
                        ' first.
                        If Level <> 3 AndAlso TimeSpanMath.iay(TimeMath.iav(ClockHelper.iat(ClockHelper.ias), Since, TimeMath.iau), TimeSpanMath.iaw) > 3000.0 Then
                            EntityStateSetter.iuk(ped, True, True, EntityStateSetter.iui)
                            Holder12.lqh(Me, Holder12.Holder12Slot08)
                            Return
                        End If
                        ' Level 1 goes on only while the parent is paused. Otherwise it shows the
                        ' help text, if active, and ends the sequence.
                        If Level = 1 Then
                            If Not CType(Parent, PedContext).IsPaused Then
                                If CType(Parent, PedContext).IsActive Then
                                    HelpMessages.irv(TextTable.iaj(95872, TextTable.iag), 3000, False, HelpMessages.irt)
                                End If
                                Holder12.lqh(Me, Holder12.Holder12Slot08)
                                Return
                            End If
                            If CType(Parent, PedContext).IsActive2 Then
                                ActionInvoker.itl(Parent, False, False, ActionInvoker.ite)
                            End If
                            ' Each animation check starts the clip if it is not playing and
                            ' returns. The stage stays at 1 until a later call finds the clip
                            ' running.
                            If Not EntityCheck.iyd(ped, TextTable.iaj(13158, TextTable.iag), TextTable.iaj(20710, TextTable.iag), 1.0, EntityCheck.iyb) Then
                                PedAnimator.iyf(ped, TextTable.iaj(13158, TextTable.iag), TextTable.iaj(20710, TextTable.iag), 4.0, CType(48, PedAnimations.animFlags), False, 1.0, 0.01, True, "", -8.0, -1, False, PedAnimator.iye)
                                Return
                            End If
                            ' Sets the first clip with the same 0.01 value used when it was
                            ' started, before the second clip is checked.
                            EntityAnimator.iyn(ped, TextTable.iaj(13158, TextTable.iag), TextTable.iaj(20710, TextTable.iag), 0.01, EntityAnimator.iyl)
                            If Not EntityCheck.iyd(ped, TextTable.iaj(13256, TextTable.iag), TextTable.iaj(20670, TextTable.iag), 1.0, EntityCheck.iyb) Then
                                PedAnimator.iyf(ped, TextTable.iaj(13256, TextTable.iag), TextTable.iaj(20670, TextTable.iag), 8.0, PedAnimations.animFlags.unk2_air, False, 1.0, 0.439153574109078, True, "", -8.0, -1, False, PedAnimator.iye)
                                Return
                            End If
                            ' Level 2 starts here. Since is reset for the 3000 timeout, and
                            ' Enabled arms the one-shot ground hit check in level 2.
                            Level = 2
                            Since = ClockHelper.iat(ClockHelper.ias)
                            Enabled = True
                            EntityAnimator.iyn(ped, TextTable.iaj(13256, TextTable.iag), TextTable.iaj(20670, TextTable.iag), 0.439153574109078, EntityAnimator.iyl)
                            ' Anchor is 100 units from the ped along the VectorFactory.ilv vector.
                            ' If that vector were (0,0,1), a ped at (5,5,10) would get Anchor
                            ' (5,5,110).
                            Anchor = VectorOps.isl(PositionReader.iib(ped, PositionReader.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 100.0F, FloatMath.ise), VectorOps.isj)
                            EntityStateSetter.iuk(ped, False, True, EntityStateSetter.iui)
                            ' Both blend values are multiplied by 1.0, so 0.1 and 0.5 reach
                            ' EffectSpawner unchanged.
                            Dim blendInDelta As Double = 0.1
                            Dim blendOutDelta As Double = 0.5
                            EffectSpawner.iyj(ped, 57005, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                            EffectSpawner.iyj(ped, 18905, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                            EffectSpawner.iyj(ped, 52301, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                            EffectSpawner.iyj(ped, 14201, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                            EffectSpawner.iyj(ped, 31086, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                            EffectSpawner.iyj(ped, 45509, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                            EffectSpawner.iyj(ped, 40269, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                            ' The two tf.jwi calls at the ped's position differ only in text key
                            ' and the 0.5 versus 0.7 argument.
                            tf.jwi(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), TextTable.iaj(20606, TextTable.iag), BlipFactory.ieh), PositionReader.iib(ped, PositionReader.iht), False, 0.5, 150.0, False, False, 0.0, tf.jwh)
                            tf.jwi(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), TextTable.iaj(53466, TextTable.iag), BlipFactory.ieh), PositionReader.iib(ped, PositionReader.iht), False, 0.7, 150.0, False, False, 0.0, tf.jwh)
                            ' If ModelLoader.iks returns false, no effects are spawned and nothing
                            ' retries, since Level is already 2.
                            If ModelLoader.iks(ModelLoader.ikm) Then
                                ' Both 0 and 360 are included, so this makes nine spawns, and the
                                ' first and last have the same rotation.
                                For angle As Double = 0.0 To 360.0 Step 45.0
                                    ExplosionSpawner.izz(CType(PedAnimations.EffectAnchor, Entity), TextTable.iaj(20726, TextTable.iag), TextTable.iaj(20754, TextTable.iag), VectorMath.iyt(VectorOps.isl(PositionReader.iib(ped, PositionReader.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 0.5F, FloatMath.ise), VectorOps.isj), VectorMath.iyp), New Vector3(90.0F, CSng(angle), 0.0F), 2.0, 1.0, ExplosionSpawner.izy)
                                Next
                            End If
                            ' Level 2 work starts on the next call.
                            Return
                        ElseIf Level = 2 Then
                            ' Enabled makes this a one-shot check. The first map hit along ped to
                            ' ped plus ilv clears it, so the ring of effects at the hit point
                            ' spawns once per level 2.
                            If Enabled Then
                                hit = Raycaster.jab(PositionReader.iib(ped, PositionReader.iht), VectorOps.isl(PositionReader.iib(ped, PositionReader.iht), VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), IntersectOptions.Map, ped, Raycaster.jaa)
                                If HitUtil.iyy(hit, HitUtil.iyw) Then
                                    Enabled = False
                                    If ModelLoader.iks(ModelLoader.ikm) Then
                                        For angle As Double = 0.0 To 360.0 Step 45.0
                                            ExplosionSpawner.izz(CType(PedAnimations.EffectAnchor, Entity), TextTable.iaj(20726, TextTable.iag), TextTable.iaj(20754, TextTable.iag), VectorMath.iyt(DistanceHelper.izb(hit, DistanceHelper.iyz), VectorMath.iyp), New Vector3(CSng(angle), 180.0F, 0.0F), 2.0, 1.0, ExplosionSpawner.izy)
                                        Next
                                    End If
                                End If
                            End If
                            ' On every call the ped is forced toward Anchor. The direction comes
                            ' from Anchor minus the ped position, passed through VectorMath.iyt
                            ' and scaled by 100.
                            Dim towardAnchor As Vector3 = VectorMath.iyt(VectorOps.isl(Anchor, PositionReader.iib(ped, PositionReader.iht), VectorOps.isk), VectorMath.iyo)
                            EntityForcer.ize(ped, 2000.0, EntityForcer.izc)
                            EntityActions.izr(ped, FloatMath.isf(towardAnchor, 100.0F, FloatMath.ise), EntityActions.izf)
                            ' Offset2 points from the ped toward Origin and is stored on the
                            ' parent, where level 3 reuses it.
                            CType(Parent, PedContext).Offset2 = VectorMath.iyt(VectorOps.isl(Origin, PositionReader.iib(ped, PositionReader.iht), VectorOps.isk), VectorMath.iyo)
                            CType(Parent, PedContext).Offset2.Z = 0.0F
                            CameraControl.ixi(ped, CSng(DirectionMath.iyh(CType(Parent, PedContext).Offset2, DirectionMath.iyg)), CameraControl.iwz)
                            ' The ped counts as arrived within 2.0 of Anchor, measured with the
                            ' iip variant of DistanceCalc.
                            If DistanceCalc.iir(PositionReader.iib(ped, PositionReader.iht), Anchor, DistanceCalc.iip) < 2.0F Then
                                Level = 3
                                Since = ClockHelper.iat(ClockHelper.ias)
                                If CType(Parent, PedContext).IsActive2 Then
                                    ActionInvoker.itl(Parent, False, False, ActionInvoker.ite)
                                End If
                                If Tag IsNot Nothing Then
                                    tv.jyv(Tag, tv.jyf)
                                End If
                                ' The drop-off handling runs only when the ped is more than 400
                                ' from Origin, measured with the iiq variant.
                                If DistanceCalc.iir(PositionReader.iib(ped, PositionReader.iht), Origin, DistanceCalc.iiq) > 400.0F Then
                                    If Tag IsNot Nothing Then
                                        ' The marker goes 5 units along ilv from Tag's position if
                                        ' Tag exists, and otherwise from the ped's position.
                                        tf.jwi(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), TextTable.iaj(53466, TextTable.iag), BlipFactory.ieh), VectorOps.isl(PositionReader.iib(Tag, PositionReader.ihy), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 5.0F, FloatMath.ise), VectorOps.isj), False, 0.5, 150.0, False, False, 0.0, tf.jwh)
                                    Else
                                        tf.jwi(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), TextTable.iaj(53466, TextTable.iag), BlipFactory.ieh), VectorOps.isl(PositionReader.iib(ped, PositionReader.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 5.0F, FloatMath.ise), VectorOps.isj), False, 0.5, 150.0, False, False, 0.0, tf.jwh)
                                    End If
                                    ' This calls Holder12.lqh on Parent with Holder12Slot09, not
                                    ' on Me with Slot08. Level stays 3.
                                    Holder12.lqh(Parent, Holder12.Holder12Slot09)
                                End If
                            End If
                            Return
                        ElseIf Level = 3 Then
                            ' Example: at 600 from Origin, distanceFactor is 0.6, so 1200 is
                            ' combined with 4000 by MathUtil.igm to get waitTime.
                            Dim distanceFactor As Double = DistanceCalc.iir(PositionReader.iib(ped, PositionReader.iht), Origin, DistanceCalc.iiq) / 1000.0F
                            Dim waitTime As Double = MathUtil.igm(4000.0, 2000.0 * distanceFactor, MathUtil.igj)
                            ' Until waitTime has elapsed, the ped keeps facing along Offset2 and
                            ' is pushed along it. The push strength comes from LerpMath.jmb
                            ' applied to 150 and the distance to Origin.
                            If TimeSpanMath.iay(TimeMath.iav(ClockHelper.iat(ClockHelper.ias), Since, TimeMath.iau), TimeSpanMath.iaw) < waitTime Then
                                CameraControl.ixi(ped, CSng(DirectionMath.iyh(CType(Parent, PedContext).Offset2, DirectionMath.iyg)), CameraControl.iwz)
                                EntityActions.izr(ped, FloatMath.isf(CType(Parent, PedContext).Offset2, LerpMath.jmb(150.0F, DistanceCalc.iir(PositionReader.iib(ped, PositionReader.iht), Origin, DistanceCalc.iiq), LerpMath.jlz), FloatMath.ise), EntityActions.izf)
                                Return
                            End If
                            ' After waitTime, the stage also needs more than 1000 elapsed. If
                            ' waitTime is below 1000, calls in between do nothing.
                            If TimeSpanMath.iay(TimeMath.iav(ClockHelper.iat(ClockHelper.ias), Since, TimeMath.iau), TimeSpanMath.iaw) > 1000.0 Then
                                Level = 4
                                ' Passing a zero vector stops the push applied during level 3.
                                EntityActions.izr(ped, New Vector3(), EntityActions.izf)
                                Since = ClockHelper.iat(ClockHelper.ias)
                                ' Moves the ped 50 units along ilv from Origin before searching
                                ' for ground.
                                EntityForceUtil.isn(ped, VectorOps.isl(Origin, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 50.0F, FloatMath.ise), VectorOps.isj), False, EntityForceUtil.ism)
                                AnimationControl.irf(ped, True, AnimationControl.iqo)
                                PriorityHelper.ihm(100, PriorityHelper.ihd)
                                ' Makes up to 30 attempts. A Z of exactly 0 counts as a miss, and
                                ' the ped is then moved 50 along ilv from where it is. If every
                                ' attempt misses, Origin stays unchanged.
                                For attempt As Integer = 1 To 30
                                    Dim groundPos As Vector3 = VectorMath.iyt(VectorOps.isl(PositionReader.iib(ped, PositionReader.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 200.0F, FloatMath.ise), VectorOps.isj), VectorMath.iyq)
                                    If groundPos.Z <> 0.0F Then
                                        ' Origin becomes 2 units along ilv from the found point,
                                        ' which is the target for levels 5 and 6.
                                        Origin = VectorOps.isl(groundPos, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 2.0F, FloatMath.ise), VectorOps.isj)
                                        Exit For
                                    End If
                                    EntityForceUtil.isn(ped, VectorOps.isl(PositionReader.iib(ped, PositionReader.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 50.0F, FloatMath.ise), VectorOps.isj), False, EntityForceUtil.ism)
                                    PriorityHelper.ihm(10, PriorityHelper.ihd)
                                Next
                                ' Repositions the ped using Origin, which may have just been
                                ' updated.
                                EntityForceUtil.isn(ped, VectorOps.isl(Origin, FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 50.0F, FloatMath.ise), VectorOps.isj), False, EntityForceUtil.ism)
                                If CType(Parent, PedContext).IsActive2 Then
                                    ActionInvoker.itl(Parent, False, False, ActionInvoker.ite)
                                End If
                                EntityMarker.ipw(Parent, EntityMarker.ipl)
                                ' Moves Tag to a point found from a rotation of Origin by 10 plus
                                ' 20 along ilv, passed through iyq and then offset by ilv. The
                                ' NativeCover call is then made again.
                                If Tag IsNot Nothing Then
                                    EntityActions.izr(Tag, VectorOps.isl(VectorMath.iyt(VectorOps.isl(RotationFactory.iux(Origin, 10.0F, RotationFactory.iuw), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 20.0F, FloatMath.ise), VectorOps.isj), VectorMath.iyq), VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), EntityActions.izp)
                                    NativeCover.ivn(Tag, ped, NativeCover.ivk)
                                End If
                                EntityStateSetter.iuk(ped, True, True, EntityStateSetter.iui)
                                AnimationControl.irf(ped, True, AnimationControl.iqq)
                                EntityMarker.ipw(ped, EntityMarker.ipu)
                                ' Uses the same text key pair as the first clip in level 1.
                                SpeechHelper.izt(ped, TextTable.iaj(13158, TextTable.iag), TextTable.iaj(20710, TextTable.iag), 1.5, SpeechHelper.izs)
                                Dim blendInDelta As Double = 0.2
                                Dim blendOutDelta As Double = 0.5
                                EffectSpawner.iyj(ped, 57005, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                                EffectSpawner.iyj(ped, 18905, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                                EffectSpawner.iyj(ped, 52301, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                                EffectSpawner.iyj(ped, 14201, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                                EffectSpawner.iyj(ped, 31086, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                                EffectSpawner.iyj(ped, 45509, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                                EffectSpawner.iyj(ped, 40269, TextTable.iaj(20560, TextTable.iag), TextTable.iaj(12796, TextTable.iag), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * blendInDelta, 1.0 * blendOutDelta, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                            End If
                            Return
                        ElseIf Level = 4 Then
                            ' Level 4 lasts exactly one call. Resetting Since here starts level
                            ' 5's 3000 timeout.
                            Level = 5
                            Since = ClockHelper.iat(ClockHelper.ias)
                            Return
                        ElseIf Level = 5 Then
                            AnimationControl.irf(ped, False, AnimationControl.iqo)
                            ' Same push as level 2, but aimed at Origin.
                            Dim towardOrigin As Vector3 = VectorMath.iyt(VectorOps.isl(Origin, PositionReader.iib(ped, PositionReader.iht), VectorOps.isk), VectorMath.iyo)
                            EntityForcer.ize(ped, 2000.0, EntityForcer.izc)
                            EntityActions.izr(ped, FloatMath.isf(towardOrigin, 100.0F, FloatMath.ise), EntityActions.izf)
                            ' Arrival at Origin uses a wider radius of 3.0 than level 2's 2.0.
                            If DistanceCalc.iir(PositionReader.iib(ped, PositionReader.iht), Origin, DistanceCalc.iip) < 3.0F Then
                                Level = 6
                                Since = ClockHelper.iat(ClockHelper.ias)
                                EntityStateSetter.iuk(ped, True, True, EntityStateSetter.iui)
                            End If
                            Return
                        ElseIf Level = 6 Then
                            ' Level 6 ends the sequence once more than 1000 has elapsed. Until
                            ' then each call does nothing here.
                            If TimeSpanMath.iay(TimeMath.iav(ClockHelper.iat(ClockHelper.ias), Since, TimeMath.iau), TimeSpanMath.iaw) > 1000.0 Then
                                Holder12.lqh(Me, Holder12.Holder12Slot08)
                            End If
                        End If
                    End If
                End Sub

            End Class

        End Class

    End Class
End Namespace
