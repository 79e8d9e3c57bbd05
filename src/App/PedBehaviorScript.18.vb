Imports GTA
Imports GTA.Math
Imports System.Runtime.CompilerServices

Namespace App

Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class InteractionModes

        Partial Friend Class InteractionController


            <MethodImpl(MethodImplOptions.NoInlining)>
            Public Sub RunInteraction()
                Dim playerSeen As Boolean
                Dim shouldStop As Boolean
                Dim nowTime As Date
                Dim elapsed As TimeSpan
                Dim hasArrived As Boolean
                Dim targetVector As Vector3
                Dim mode As InteractionModes.TpedInteractMode

                ' When PedQuery.jpn passes, _expiresAt is refreshed to now, so the 500 threshold
                ' below measures time since this check last passed.
                playerSeen = PedQuery.jpn(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PedQuery.jou)
                If playerSeen Then
                    Me._expiresAt = ClockHelper.iat(ClockHelper.ias)
                End If

                ' If ActionCheck.jev fails for _target, the interaction stops at once. Otherwise
                ' it continues within 500 of the last refresh, and past that only KickEnabled
                ' decides. For example, 800 since the refresh with KickEnabled False still
                ' continues.
                If Not ActionCheck.jev(Me._target, ActionCheck.jee) Then
                    shouldStop = True
                Else
                    nowTime = ClockHelper.iat(ClockHelper.ias)
                    elapsed = TimeMath.iav(nowTime, Me._expiresAt, TimeMath.iau)
                    If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) <= 500.0 Then
                        shouldStop = False
                    Else
                        ' DirectCast throws if _pageInfo is not an InteractionModes instance.
                        shouldStop = DirectCast(Me._pageInfo, InteractionModes).KickEnabled
                    End If
                End If

                If shouldStop Then
                    ' Both stop paths in this method call the same slot pair, and stage 6 of
                    ' ProcessStages does as well.
                    Holder12.lqh(Me, Holder12.Holder12Slot02)
                    Holder12.lqh(Me, Holder12.Holder12Slot03)
                    Return
                End If

                ' These two calls run on every tick that passes the stop check, before the arrival
                ' test.
                EntityFlags.ini(DirectCast(Me._target, Entity), EntityFlags.ing)
                EffectPlayer.jsk(DirectCast(Me._target, Entity), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), 1000, EffectPlayer.jsj)

                nowTime = ClockHelper.iat(ClockHelper.ias)
                elapsed = TimeMath.iav(nowTime, Me._startTime, TimeMath.iau)
                ' For the first 10000 after _startTime the arrival test is skipped. Because
                ' ProcessStages resets _startTime on each stage change, this window restarts with
                ' every stage.
                If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) <= 10000.0 Then
                    hasArrived = False
                Else
                    targetVector = PositionReader.iib(Me._target, PositionReader.ihv)
                    ' Arrival means the VectorDistance2.jqe result for the target's position is
                    ' below 1.0.
                    hasArrived = VectorDistance2.jqe(targetVector, VectorDistance2.jqd) < 1.0F
                End If

                If hasArrived Then
                    Holder12.lqh(Me, Holder12.Holder12Slot02)
                    Holder12.lqh(Me, Holder12.Holder12Slot03)
                    Return
                End If

                ' Only robber and flowers hand off to another slot. Any other mode ends the call
                ' here with no further action.
                mode = Me._mode
                If mode = InteractionModes.TpedInteractMode.robber Then
                    Holder12.lqh(Me, Holder12.Holder12Slot05)
                    Return
                End If

                If mode = InteractionModes.TpedInteractMode.flowers Then
                    Holder12.lqh(Me, Holder12.Holder12Slot04)
                    Return
                End If
            End Sub

            <MethodImpl(MethodImplOptions.NoInlining)>
            Friend Sub ProcessStages()
                Dim facePlayer As Boolean
                Dim direction As Vector3
                Dim offset As Vector3
                Dim nowTime As Date
                Dim elapsed As TimeSpan

                ' From stage 2 through stage 6 the target is turned each call. Z is zeroed before
                ' DirectionMath.iyh, so a height difference between the two peds does not affect
                ' the heading.
                facePlayer = Me._stage > 1 AndAlso Me._stage < 7
                If facePlayer Then
                    direction = VectorMath.iyt(VectorOps.isl(PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), PositionReader.iib(Me._target, PositionReader.iht), VectorOps.isk), VectorMath.iyo)
                    direction.Z = 0.0F
                    CameraControl.ixi(Me._target, CSng(DirectionMath.iyh(direction, DirectionMath.iyg)), CameraControl.iwz)
                End If

                If Me._stage = 1 Then
                    offset = PositionReader.iib(Me._target, PositionReader.iht)
                    ' Stage 1 closes the gap until the two positions are within 1.6.
                    If DistanceCalc.iir(offset, PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), DistanceCalc.iip) > 1.6 Then
                        nowTime = ClockHelper.iat(ClockHelper.ias)
                        elapsed = TimeMath.iav(nowTime, Me._endTime, TimeMath.iau)
                        ' Movement is reissued at most once per 1000, throttled by _endTime and
                        ' not _startTime, so the stage timer is untouched.
                        If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 1000.0 Then
                            Me._endTime = ClockHelper.iat(ClockHelper.ias)
                            AnimationControl.irf(Me._target, True, AnimationControl.ira)
                            offset = PositionReader.iib(Me._target, PositionReader.iht)
                            ' The destination lies 1.3 along the normalized direction between the
                            ' two positions, measured from the other ped. Beyond 10 the command
                            ' uses izn, otherwise izq. For example, at distance 5 with the last
                            ' command 1200 ago, the izq variant is issued.
                            If DistanceCalc.iir(offset, PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), DistanceCalc.iip) > 10.0F Then
                                EntityActions.izr(BoneLookup.iwy(Me._target, BoneLookup.iwx), VectorOps.isl(PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), FloatMath.isf(VectorMath.iyt(VectorOps.isl(PositionReader.iib(Me._target, PositionReader.iht), PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), VectorOps.isk), VectorMath.iyo), 1.3F, FloatMath.ise), VectorOps.isj), EntityActions.izn)
                            Else
                                EntityActions.izr(BoneLookup.iwy(Me._target, BoneLookup.iwx), VectorOps.isl(PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), FloatMath.isf(VectorMath.iyt(VectorOps.isl(PositionReader.iib(Me._target, PositionReader.iht), PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), VectorOps.isk), VectorMath.iyo), 1.3F, FloatMath.ise), VectorOps.isj), EntityActions.izq)
                            End If
                        End If
                    Else
                        ' Reaching 1.6 or less moves to stage 2. _originY is derived from the
                        ' closing distance, which is at most 1.6 here.
                        Me._stage = 2
                        Me._startTime = ClockHelper.iat(ClockHelper.ias)
                        NativeCover.ivn(BoneLookup.iwy(Me._target, BoneLookup.iwx), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), NativeCover.ivj)
                        offset = PositionReader.iib(Me._target, PositionReader.iht)
                        Me._originY = LerpMath.jmb(1.0F, DistanceCalc.iir(offset, PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), DistanceCalc.iip), LerpMath.jma)
                    End If

                ElseIf Me._stage = 2 Then
                    nowTime = ClockHelper.iat(ClockHelper.ias)
                    elapsed = TimeMath.iav(nowTime, Me._startTime, TimeMath.iau)
                    ' Stage 2 is a pause of more than 500 before the first animation begins.
                    If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 500.0 Then
                        Me._stage = 3
                        Me._startTime = ClockHelper.iat(ClockHelper.ias)
                    End If

                ElseIf Me._stage = 3 Then
                    ' Until EntityCheck.iyd reports the first animation pair, PedAnimator.iyf is
                    ' called again each tick to start it.
                    If Not EntityCheck.iyd(DirectCast(Me._target, Entity), TextTable.iaj(95522, TextTable.iag), TextTable.iaj(53508, TextTable.iag), 1.0, EntityCheck.iyb) Then
                        PedAnimator.iyf(DirectCast(Me._target, Ped), TextTable.iaj(95522, TextTable.iag), TextTable.iaj(53508, TextTable.iag), 4.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.iye)
                    Else
                        EntityAnimator.iyn(DirectCast(Me._target, Entity), TextTable.iaj(95522, TextTable.iag), TextTable.iaj(53508, TextTable.iag), 1.0, EntityAnimator.iyk)
                        ' _distanceBias is Chance.iwu scaled by 0.4. It lowers stage 4's
                        ' threshold, so a value of 0.5 gives a bias of 0.2 and a threshold of
                        ' about 0.655.
                        Me._distanceBias = Chance.iwu(PedBehaviorScript.ChannelHandle, Chance.iwa) * 0.4
                        Me._stage = 4
                        Me._startTime = ClockHelper.iat(ClockHelper.ias)
                    End If

                ElseIf Me._stage = 4 Then
                    ' Stage 5 is entered once the check at the biased threshold fails. This
                    ' happens whether or not the owner branch below runs.
                    If Not EntityCheck.iyd(DirectCast(Me._target, Entity), TextTable.iaj(95522, TextTable.iag), TextTable.iaj(53508, TextTable.iag), 0.85525048595667 - Me._distanceBias, EntityCheck.iyb) Then
                        Me._stage = 5
                        Me._startTime = ClockHelper.iat(ClockHelper.ias)
                        ' The owner block runs only when EntityChecker.iio passes for _owner. The
                        ' force vector combines a point 0.2 along the normalized direction, a
                        ' VectorFactory vector, and a second VectorFactory vector halved.
                        If EntityChecker.iio(DirectCast(Me._owner, Entity), EntityChecker.iie) Then
                            EntityStateSetter.iuk(DirectCast(Me._owner, Entity), False, True, EntityStateSetter.iui)
                            EntityCleanup.jjg(Me._owner, EntityCleanup.jjc)
                            EntityForceUtil.isn(DirectCast(Me._owner, Entity), VectorOps.isl(VectorMath.iyt(VectorOps.isl(VectorOps.isl(PositionReader.iib(Me._target, PositionReader.iht), FloatMath.isf(VectorMath.iyt(VectorOps.isl(PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), PositionReader.iib(Me._target, PositionReader.iht), VectorOps.isk), VectorMath.iyo), 0.2F, FloatMath.ise), VectorOps.isj), VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), VectorMath.iyq), FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 0.5F, FloatMath.ise), VectorOps.isj), False, EntityForceUtil.ism)
                            AnimationControl.irf(Me._owner, True, AnimationControl.iqo)
                            EntityActions.izr(Me._owner, New Vector3(), EntityActions.izg)
                        End If
                    End If

                ElseIf Me._stage = 5 Then
                    ' Stage 5 repeats stage 3's start-then-confirm pattern with the second
                    ' animation pair, starting at offset 0.264666596889496.
                    If Not EntityCheck.iyd(DirectCast(Me._target, Entity), TextTable.iaj(95588, TextTable.iag), TextTable.iaj(95650, TextTable.iag), 1.0, EntityCheck.iyb) Then
                        PedAnimator.iyf(DirectCast(Me._target, Ped), TextTable.iaj(95588, TextTable.iag), TextTable.iaj(95650, TextTable.iag), 4.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.264666596889496, True, "", -8.0, -1, False, PedAnimator.iye)
                    Else
                        EntityAnimator.iyn(DirectCast(Me._target, Entity), TextTable.iaj(95588, TextTable.iag), TextTable.iaj(95650, TextTable.iag), 1.0, EntityAnimator.iyk)
                        Me._stage = 6
                        Me._startTime = ClockHelper.iat(ClockHelper.ias)
                    End If

                ElseIf Me._stage = 6 Then
                    ' Stage 6 ends the interaction once the check at 0.804666596889496 fails,
                    ' which is 0.54 past stage 5's start offset. Any _stage value outside 1 to 6
                    ' does nothing in this method.
                    If Not EntityCheck.iyd(DirectCast(Me._target, Entity), TextTable.iaj(95588, TextTable.iag), TextTable.iaj(95650, TextTable.iag), 0.804666596889496, EntityCheck.iyb) Then
                        Holder12.lqh(Me, Holder12.Holder12Slot02)
                        Holder12.lqh(Me, Holder12.Holder12Slot03)
                    End If
                End If
            End Sub

        End Class
    End Class
End Class
End Namespace
