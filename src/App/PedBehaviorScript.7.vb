' Drives a staged ped encounter as a state machine keyed on ModeIndex. ProcessEncounter advances
' it one step per call, and ProcessStageLogic resets the animation and route state of a run that
' is left early. Stage 1 anchors BasePosition and waits for two animations, stage 2 pushes the ped
' toward EndPosition, stage 3 places it there and adjusts the return height, stage 4 pushes it
' back to BasePosition, and stage 5 waits before finishing. All stages share LastTimestamp: each
' transition refreshes it, and ProcessEncounter ends the run once more than 3000 has elapsed on
' it.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        ''' <summary>
        ''' Resets a run in progress. ModeIndex is zeroed first, so later calls do nothing until
        ''' ModeIndex is set above zero again. The ped is looked up afresh for each call rather than
        ''' cached. The animation pairs passed to AnimationPlayer.izt include the two that stage 1
        ''' starts.
        ''' </summary>
        Friend Sub ProcessStageLogic()
            If ModeIndex > 0 Then
                ModeIndex = 0
                If Not ObjectChecks.iov(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ObjectChecks.iom) Then
                    AnimationControl.irf(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), True, AnimationControl.iqq)
                End If
                AnimationControl.irf(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), False, AnimationControl.iqo)
                AnimationPlayer.izt(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), HashLookup.iaj(13256, HashLookup.iag), HashLookup.iaj(20670, HashLookup.iag), 10.0, AnimationPlayer.izs)
                AnimationPlayer.izt(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), HashLookup.iaj(13158, HashLookup.iag), HashLookup.iaj(20710, HashLookup.iag), 1.5, AnimationPlayer.izs)
                AnimationPlayer.izt(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), HashLookup.iaj(13016, HashLookup.iag), HashLookup.iaj(20544, HashLookup.iag), 1.5, AnimationPlayer.izs)
                ' Clearing RouteHandle makes the next ProcessEncounter call build a new one
                ' through mk.ixy instead of reusing this one. ml.iya then receives Nothing,
                ' whereas ProcessEncounter passes it the live handle.
                If RouteHandle IsNot Nothing Then
                    EntityMarker.ipw(RouteHandle, EntityMarker.ipv)
                    RouteHandle = Nothing
                    ml.iya(Nothing, ml.ixz)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs one step of the encounter per call and must be called repeatedly. Stages 1, 2 and 4
        ''' return without advancing until their condition holds, while stage 3 always advances in a
        ''' single call.
        ''' </summary>
        Friend Sub ProcessEncounter()
            Dim ped As GTA.Ped
            Dim currentTime As Date
            Dim elapsed As TimeSpan
            Dim forceMin As Double
            Dim forceMax As Double
            Dim pushMin As Double
            Dim pushMax As Double
            Dim direction As GTA.Math.Vector3
            Dim returnDirection As GTA.Math.Vector3
            Dim currentPosition As GTA.Math.Vector3
            Dim groundPosition As GTA.Math.Vector3
            Dim hit As GTA.RaycastResult

            ' The ped is read at the start of every call, so each step acts on whatever the lookup
            ' currently returns.
            ped = ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw)
            ' RouteHandle is built on the first call of a run. On later calls it is passed to
            ' ml.iya and, unless ObjectChecks.iov reports the ion condition, given a hand camera
            ' shake of amplitude 2.
            If RouteHandle Is Nothing Then
                RouteHandle = mk.ixy(VectorFactory.imi(VectorFactory.ilr), VectorFactory.imi(VectorFactory.ilx), TimeSource.ixw(TimeSource.ixr), mk.ixx)
            Else
                ml.iya(RouteHandle, ml.ixz)
                If Not ObjectChecks.iov(RouteHandle, ObjectChecks.ion) Then
                    mz.izx(RouteHandle, GTA.CameraShake.Hand, 2.0F, mz.izw)
                End If
            End If

            ' This guard covers every stage. Once the time since LastTimestamp exceeds 3000, the
            ' ped state is restored, the ped is placed back at BasePosition, and the run ends
            ' through the same EntityMarker.ipw call that stage 5 uses. Stages 1, 2 and 4 stamp
            ' the clock only when they advance, so each has this long to finish.
            currentTime = Clock.iat(Clock.ias)
            elapsed = TimeMath.iav(currentTime, LastTimestamp, TimeMath.iau)
            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 3000.0 Then
                EntityStateSetter.iuk(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), True, True, EntityStateSetter.iui)
                mi.ixq(Me, ModeHandle, False, 100, mi.ixp)
                ' The state call is repeated after mi.ixq, so the last state set on the ped comes
                ' after that call.
                EntityStateSetter.iuk(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), True, True, EntityStateSetter.iui)
                EntityForceUtil.isn(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), BasePosition, False, EntityForceUtil.ism)
                EntityMarker.ipw(Me, EntityMarker.ipt)
                Return
            End If

            Select Case ModeIndex
                Case 1
                    ' BasePosition is rewritten on every stage 1 call, including the one that
                    ' advances. It therefore ends up as the ped's position when the stage moves
                    ' on.
                    BasePosition = EntityPosition.iib(ped, EntityPosition.iht)
                    ' Each animation is started and the method returns until EntityCheck.iyd
                    ' reports it. Stage 1 therefore needs at least three calls: one per animation
                    ' start, then one to advance.
                    If Not EntityCheck.iyd(ped, HashLookup.iaj(13158, HashLookup.iag), HashLookup.iaj(20710, HashLookup.iag), 1.0, EntityCheck.iyb) Then
                        PedAnimator.iyf(ped, HashLookup.iaj(13158, HashLookup.iag), HashLookup.iaj(20710, HashLookup.iag), 4.0, Game.Animation.animFlags.unk2_missloop Or Game.Animation.animFlags.unk10_stopLastFrame, False, 1.0, 0.01, True, "", -8.0, -1, False, PedAnimator.iye)
                        Return
                    End If
                    ' The 0.01 given here matches the value used when starting this animation.
                    EntityAnimator.iyn(ped, HashLookup.iaj(13158, HashLookup.iag), HashLookup.iaj(20710, HashLookup.iag), 0.01, EntityAnimator.iyl)
                    If Not EntityCheck.iyd(ped, HashLookup.iaj(13256, HashLookup.iag), HashLookup.iaj(20670, HashLookup.iag), 1.0, EntityCheck.iyb) Then
                        ' The second animation is started with 0.439153574109078, and
                        ' EntityAnimator.iyn applies that same value again once the animation is
                        ' confirmed.
                        PedAnimator.iyf(ped, HashLookup.iaj(13256, HashLookup.iag), HashLookup.iaj(20670, HashLookup.iag), 8.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.439153574109078, True, "", -8.0, -1, False, PedAnimator.iye)
                        Return
                    End If
                    ' Stamping LastTimestamp here starts the 3000 window for the whole outward
                    ' push.
                    ModeIndex = 2
                    LastTimestamp = Clock.iat(Clock.ias)
                    EntityAnimator.iyn(ped, HashLookup.iaj(13256, HashLookup.iag), HashLookup.iaj(20670, HashLookup.iag), 0.439153574109078, EntityAnimator.iyl)
                    ' EndPosition lies 100 times the VectorFactory.ilv vector from the ped; for a
                    ' unit ilv vector, the target is 100 units away.
                    EndPosition = VectorOps.isl(EntityPosition.iib(ped, EntityPosition.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 100.0F, FloatMath.ise), VectorOps.isj)
                    EntityStateSetter.iuk(ped, False, True, EntityStateSetter.iui)
                    ' forceMin and forceMax go unchanged to all seven EffectSpawner.iyj calls.
                    ' Each call uses a different numeric id and the same other arguments.
                    forceMin = 0.1
                    forceMax = 0.5
                    EffectSpawner.iyj(ped, 57005, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * forceMin, 1 * forceMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(ped, 18905, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * forceMin, 1 * forceMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(ped, 52301, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * forceMin, 1 * forceMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(ped, 14201, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * forceMin, 1 * forceMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(ped, 31086, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * forceMin, 1 * forceMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(ped, 45509, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * forceMin, 1 * forceMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                    EffectSpawner.iyj(ped, 40269, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * forceMin, 1 * forceMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                    BlipApi.ihc(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), HashLookup.iaj(20606, HashLookup.iag), BlipFactory.ieh), ped, False, 0.8, 150.0, False, False, 0.0, BlipApi.ihb)
                    If ModelLoader.iks(ModelLoader.ikm) Then
                        ' The loop runs nine times, for 0, 45 and so on up to 360. The 0 and 360
                        ' rotations coincide, so that orientation gets two spawns. All spawns
                        ' share the point half an ilt vector from the ped.
                        For angle As Double = 0 To 360 Step 45
                            ExplosionSpawner.izz(Game.Animation.EffectAnchor, HashLookup.iaj(20726, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), VectorMath.iyt(VectorOps.isl(EntityPosition.iib(ped, EntityPosition.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 0.5F, FloatMath.ise), VectorOps.isj), VectorMath.iyp), New GTA.Math.Vector3(90.0F, CSng(angle), 0.0F), 2.0, 1.0, ExplosionSpawner.izy)
                        Next
                    End If
                Case 2
                    ' IsActive2 is cleared on the first map hit, so the explosion and flame ring
                    ' fire at most once while it stays false. The ray runs one unscaled ilv vector
                    ' from the ped, the same direction as the EndPosition offset, and ignores the
                    ' ped itself.
                    If IsActive2 Then
                        hit = Raycaster.jab(EntityPosition.iib(ped, EntityPosition.iht), VectorOps.isl(EntityPosition.iib(ped, EntityPosition.iht), VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), GTA.IntersectOptions.Map, ped, Raycaster.jaa)
                        If HitUtil.iyy(hit, HitUtil.iyw) Then
                            IsActive2 = False
                            ' The explosion is placed 50 ilt vectors from BasePosition, not at the
                            ' hit point. The flames below sit at the hit position from
                            ' DistanceHelper.izb and are rotated on X, where stage 1 rotates on Y.
                            nc.jad(VectorOps.isl(BasePosition, FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 50.0F, FloatMath.ise), VectorOps.isj), Game.Animation.TExplosionType.Train, 1.0, 1.0, False, True, Nothing, nc.jac)
                            If ModelLoader.iks(ModelLoader.ikm) Then
                                For flameAngle As Double = 0 To 360 Step 45
                                    ExplosionSpawner.izz(Game.Animation.EffectAnchor, HashLookup.iaj(20726, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), VectorMath.iyt(DistanceHelper.izb(hit, DistanceHelper.iyz), VectorMath.iyp), New GTA.Math.Vector3(CSng(flameAngle), 180.0F, 0.0F), 2.0, 1.0, ExplosionSpawner.izy)
                                Next
                            End If
                        End If
                    End If
                    ' Each stage 2 call recomputes the direction from the ped's current position
                    ' and reapplies both force calls. The push therefore keeps steering toward
                    ' EndPosition until the ped is within 2 of it.
                    direction = VectorMath.iyt(VectorOps.isl(EndPosition, EntityPosition.iib(ped, EntityPosition.iht), VectorOps.isk), VectorMath.iyo)
                    EntityForcer.ize(ped, 2000.0, EntityForcer.izc)
                    EntityActions.izr(ped, FloatMath.isf(direction, 100.0F, FloatMath.ise), EntityActions.izf)
                    currentPosition = EntityPosition.iib(ped, EntityPosition.iht)
                    If VectorDistance.iir(currentPosition, EndPosition, VectorDistance.iip) < 2.0F Then
                        ModeIndex = 3
                        ' On arrival, the push is replaced by an empty vector and the timer is
                        ' restarted before the ped is handled again after a 100 delay.
                        EntityActions.izr(ped, New GTA.Math.Vector3(), EntityActions.izf)
                        LastTimestamp = Clock.iat(Clock.ias)
                        mi.ixq(Me, ModeHandle, False, 100, mi.ixp)
                        AnimationControl.irf(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), True, AnimationControl.iqo)
                        Delays.ihm(100, Delays.ihd)
                        ' ped is re-read after Delays.ihm, so the effects below attach to the ped
                        ' the lookup returns after the wait, not the one read at the start of the
                        ' call.
                        ped = ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw)
                        AnimationControl.irf(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), True, AnimationControl.iqq)
                        EntityMarker.ipw(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityMarker.ipu)
                        AnimationPlayer.izt(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), HashLookup.iaj(13158, HashLookup.iag), HashLookup.iaj(20710, HashLookup.iag), 1.5, AnimationPlayer.izs)
                        ' Compared with stage 1, the lower bound rises from 0.1 to 0.2; the ids
                        ' and other arguments are the same.
                        pushMin = 0.2
                        pushMax = 0.5
                        EffectSpawner.iyj(ped, 57005, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * pushMin, 1 * pushMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                        EffectSpawner.iyj(ped, 18905, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * pushMin, 1 * pushMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                        EffectSpawner.iyj(ped, 52301, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * pushMin, 1 * pushMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                        EffectSpawner.iyj(ped, 14201, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * pushMin, 1 * pushMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                        EffectSpawner.iyj(ped, 31086, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * pushMin, 1 * pushMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                        EffectSpawner.iyj(ped, 45509, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * pushMin, 1 * pushMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                        EffectSpawner.iyj(ped, 40269, HashLookup.iaj(20560, HashLookup.iag), HashLookup.iaj(12796, HashLookup.iag), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 1 * pushMin, 1 * pushMax, 2000, ped, -1.0, -1.0, True, EffectSpawner.iyi)
                    End If
                Case 3
                    ' Stage 3 always moves to stage 4 in one call. It places the ped at
                    ' EndPosition and may raise BasePosition.Z before the return starts.
                    ModeIndex = 4
                    EntityStateSetter.iuk(ped, False, True, EntityStateSetter.iui)
                    EntityForceUtil.isn(ped, EndPosition, False, EntityForceUtil.ism)
                    groundPosition = VectorMath.iyt(EntityPosition.iib(ped, EntityPosition.iht), VectorMath.iyq)
                    ' Example: with BasePosition.Z 30 and groundPosition.Z 32, BasePosition.Z
                    ' becomes 33. With groundPosition.Z 28, it stays 30.
                    If groundPosition.Z > BasePosition.Z Then
                        BasePosition.Z = groundPosition.Z + 1.0F
                    End If
                    LastTimestamp = Clock.iat(Clock.ias)
                Case 4
                    ' Mirrors stage 2 toward BasePosition, but with a looser arrival radius of 3.
                    ' LastTimestamp is not reset while moving, so the return must finish within
                    ' 3000 of the stage 3 stamp.
                    AnimationControl.irf(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), False, AnimationControl.iqo)
                    returnDirection = VectorMath.iyt(VectorOps.isl(BasePosition, EntityPosition.iib(ped, EntityPosition.iht), VectorOps.isk), VectorMath.iyo)
                    EntityForcer.ize(ped, 2000.0, EntityForcer.izc)
                    EntityActions.izr(ped, FloatMath.isf(returnDirection, 100.0F, FloatMath.ise), EntityActions.izf)
                    currentPosition = EntityPosition.iib(ped, EntityPosition.iht)
                    If VectorDistance.iir(currentPosition, BasePosition, VectorDistance.iip) < 3.0F Then
                        ModeIndex = 5
                        LastTimestamp = Clock.iat(Clock.ias)
                        ' This True, True state matches the one the timeout path sets, reversing
                        ' the False, True set in stages 1 and 3.
                        EntityStateSetter.iuk(ped, True, True, EntityStateSetter.iui)
                    End If
                Case 5
                    ' Stage 5 ends the run once more than 1000 has passed since arrival, which
                    ' comes before the 3000 guard at the top of the method would fire.
                    currentTime = Clock.iat(Clock.ias)
                    elapsed = TimeMath.iav(currentTime, LastTimestamp, TimeMath.iau)
                    If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 1000.0 Then
                        EntityMarker.ipw(Me, EntityMarker.ipt)
                    End If
            End Select
        End Sub
    End Class
End Namespace
