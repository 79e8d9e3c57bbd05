' Runs a multi-stage sequence, one step per call, in which the player ped takes over the driver
' seat of the Target vehicle. The integer _completed selects the stage. _spawnTime times each
' stage, and _carriedPed holds whichever ped was found in the driver seat. Each stage waits on an
' animation check or an elapsed-time check before it moves to the next. Depending on _mode, the
' removed ped is detached, pushed or ragdolled, and may be told to follow the owner. A follow-up
' block driven by _isFading and _endTime reapplies that follow one second later.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Public Class BlipTarget
                Inherits StateBase

                ''' <summary>
                ''' Meant to be called repeatedly, presumably once per tick. Each call does at most
                ''' one stage's work and returns. The fading block at the end runs on every call
                ''' that reaches it, even when _completed is 0, but the early Return calls in stage
                ''' 1 and in the timeout skip it.
                ''' </summary>
                <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
                Public Sub RunStateMachine()
                    ' A value of 0 means no sequence is running, so only the fading block below is
                    ' evaluated.
                    If _completed > 0 Then
                        ' This is set again on every call while a stage is active, not just once
                        ' on entry.
                        DirectCast(_context, PedContext).IsBlended = True
                        ' Global timeout. It measures time since the last _spawnTime reset, not
                        ' since the sequence began. Stages 3, 4 and 5 do not reset it, so they
                        ' share one 2000 ms budget from the reset made on entering stage 3. Stages
                        ' 9 and 10 likewise share the reset made on entering 9. Exceeding it calls
                        ' Dispatcher with True and the OwnerFlag, and skips the fading block for
                        ' this call.
                        If TimeSpanMath.Invoke(TimeMath.Invoke(ClockHelper.Invoke(ClockHelper.NowSlot), _spawnTime, TimeMath.SubtractCall), TimeSpanMath.TotalMillisecondsSlot) > 2000.0 Then
                            Dispatcher.Invoke(Me, True, Dispatcher.OwnerFlag)
                            Return
                        End If

                        ' Stage 1 decides whether the sequence can start, can be skipped straight
                        ' to a seat warp, or must be abandoned.
                        If _completed = 1 Then
                            ' Holder19 is tried with the player's own position, 80 and 1.0 only
                            ' when the NativeVisibility IsNearTarget check at 2.0 fails. If
                            ' Holder19 also reports false, the sequence is abandoned in the same
                            ' way as a timeout.
                            If Not NativeVisibility.Invoke(_context, Target, 2.0, NativeVisibility.IsNearTarget) Then
                                ' The Dispatcher call plus Return leaves _completed unchanged, so
                                ' any further handling is up to Dispatcher.
                                If Not Holder19.Invoke(_context, PositionReader.Read(Me, PositionReader.OwnPosition), Nothing, 80, 1.0, True, Holder19.Holder19Slot01) Then
                                    Dispatcher.Invoke(Me, True, Dispatcher.OwnerFlag)
                                    Return
                                End If
                            ElseIf (_isActive OrElse DistanceCalc.Invoke(BonePositions.Invoke(Target, TextTable.Get(45702, TextTable.Source), BonePositions.BonePosition), PositionReader.Read(Target, PositionReader.Position), DistanceCalc.DistanceTo) < 0.1) AndAlso Not EntityChecker.Invoke(_carriedPed, EntityChecker.ExistsCheck) Then
                                ' This shortcut is taken when no _carriedPed exists yet, provided
                                ' either _isActive is set or the bone position lies within 0.1 of
                                ' Target's own position. The player is warped directly into the
                                ' driver seat, and Dispatcher receives False instead of True.
                                SeatTasks.Invoke(BoneLookup.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), BoneLookup.Tasks), Target, GTA.VehicleSeat.Driver, SeatTasks.WarpIntoVehicle)
                                Dispatcher.Invoke(Me, False, Dispatcher.OwnerFlag)
                                Return
                            Else
                                ' Entering stage 2 resets the timer, so the 2000 ms budget starts
                                ' again here.
                                _completed = 2
                                _spawnTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                                Holder12.Invoke(Me, Holder12.Holder12Slot16)
                            End If

                        ElseIf _completed = 2 Then
                            ' Holder12 slot 16 is invoked on every stage-2 call, not only on
                            ' entry.
                            Holder12.Invoke(Me, Holder12.Holder12Slot16)
                            ' animTime is where the first clip is held while stage 2 waits for the
                            ' second clip. It is 0.1 normally and 0.29 when _isActive is set.
                            Dim animTime As Double = 0.1
                            If _isActive Then
                                animTime = 0.29
                            End If
                            ' Both clip names come from TextTable. If the check on the first clip
                            ' fails, the clip is started with flags 48 and start time animTime.
                            ' Otherwise its time is pinned to animTime on each call.
                            If Not EntityCheck.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), 1.0, EntityCheck.AnimCheck) Then
                                PedAnimator.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), 8.0, CType(48, Game.Animation.animFlags), False, 1.0, animTime, True, "", -8.0, -1, False, PedAnimator.PlayAnimationSlot)
                            Else
                                ' Pinning the first clip here keeps it from advancing while the
                                ' second clip is being checked or started.
                                EntityAnimator.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), animTime, EntityAnimator.SetAnimTime)
                                If Not EntityCheck.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(13334, TextTable.Source), TextTable.Get(48034, TextTable.Source), 1.0, EntityCheck.AnimCheck) Then
                                    ' The second clip starts at the fixed time 0.0905230471491814.
                                    ' The same value is pinned again at the transition below.
                                    PedAnimator.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(13334, TextTable.Source), TextTable.Get(48034, TextTable.Source), 8.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.0905230471491814, True, "", -8.0, -1, False, PedAnimator.PlayAnimationSlot)
                                Else
                                    ' Stage 2 ends only once both clip checks pass. The first
                                    ' clip's speed is then set to 1.2, so it begins to play on
                                    ' from animTime.
                                    _completed = 3
                                    _spawnTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                                    EntityAnimator.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(13334, TextTable.Source), TextTable.Get(48034, TextTable.Source), 0.0905230471491814, EntityAnimator.SetAnimTime)
                                    EntityAnimator.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), 1.2, EntityAnimator.AnimSpeedSet)
                                End If
                            End If

                        ElseIf _completed = 3 Then
                            ' Stages 3, 4 and 5 each test the same first clip, against the rising
                            ' thresholds 0.29, 0.34 and 0.43. Each stage advances when its check
                            ' reports false, so each test must be passed in order.
                            If Not EntityCheck.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), 0.29, EntityCheck.AnimCheck) Then
                                _completed = 4
                                ' The front-left window action on Target is applied once, at the 3
                                ' to 4 transition.
                                WindowActions.Invoke(Target, GTA.VehicleWindow.FrontLeftWindow, WindowActions.Action)
                            End If

                        ElseIf _completed = 4 Then
                            If Not EntityCheck.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), 0.34, EntityCheck.AnimCheck) Then
                                _completed = 5
                                ' The driver seat may be empty, in which case _carriedPed does not
                                ' exist. Every later ped-specific step is guarded by ExistsCheck,
                                ' so the animation stages still run with no driver.
                                _carriedPed = SeatOccupant.Invoke(Target, GTA.VehicleSeat.Driver, SeatOccupant.GetPedOnSeat)
                                If EntityChecker.Invoke(_carriedPed, EntityChecker.ExistsCheck) Then
                                    ' Dispatcher is called with the PedFlag and True here. The
                                    ' matching False call for the same ped comes at stage 9.
                                    Dispatcher.Invoke(_carriedPed, True, Dispatcher.PedFlag)
                                    ' Every mode except carry plays a long pain sound on the
                                    ' removed ped.
                                    If Not (_mode = TMode.carry) Then
                                        PainPlayer.Invoke(_carriedPed, Game.Animation.TPainType.pain_long, PainPlayer.PlayPain)
                                    End If
                                End If
                            End If

                        ElseIf _completed = 5 Then
                            ' Passing 0.43 slows the first clip to speed 0.2 and starts a 100 ms
                            ' wait in stage 6.
                            If Not EntityCheck.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), 0.43, EntityCheck.AnimCheck) Then
                                _completed = 6
                                EntityAnimator.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), 0.2, EntityAnimator.AnimSpeedSet)
                                _spawnTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf _completed = 6 Then
                            ' Stage 6 is purely time-based. After more than 100 ms at speed 0.2,
                            ' the sequence moves on.
                            If TimeSpanMath.Invoke(TimeMath.Invoke(ClockHelper.Invoke(ClockHelper.NowSlot), _spawnTime, TimeMath.SubtractCall), TimeSpanMath.TotalMillisecondsSlot) > 100.0 Then
                                _completed = 7
                                _spawnTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                                ' From here the first clip runs at speed -1.3. The later
                                ' AnimCheck2 thresholds fall from 0.35 to 0.24 to 0.18, so each
                                ' later stage waits for the clip time to drop.
                                EntityAnimator.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), -1.3, EntityAnimator.AnimSpeedSet)
                                If EntityChecker.Invoke(_carriedPed, EntityChecker.ExistsCheck) Then
                                    ' Both effect calls take 1000 and pair _carriedPed with the
                                    ' vehicle and with the player ped. Similar pairs recur at
                                    ' stages 8 and 9.
                                    EffectPlayer.Invoke(_carriedPed, Target, 1000, EffectPlayer.Effect)
                                    EffectPlayer.Invoke(_carriedPed, ModelLookup.Invoke(Me, ModelLookup.PlayerPed), 1000, EffectPlayer.Effect)
                                    ' Tasks are cleared before the leave-vehicle task is issued,
                                    ' so any task the ped already holds does not block the new
                                    ' one.
                                    AnimationPlayer2.Invoke(BoneLookup.Invoke(_carriedPed, BoneLookup.Tasks), AnimationPlayer2.ClearAll)
                                    VehicleTasks.Invoke(BoneLookup.Invoke(_carriedPed, BoneLookup.Tasks), Target, VehicleTasks.LeaveVehicle)
                                    Holder12.Invoke(Me, Holder12.Holder12Slot17)
                                End If
                            End If

                        ElseIf _completed = 7 Then
                            ' Stage 7 waits until the AnimCheck2 test at 0.35 fails, then takes a
                            ' snapshot of nearby props.
                            If Not EntityCheck.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), 0.35, EntityCheck.AnimCheck2) Then
                                _completed = 8
                                ' The list is reset and then filled with the handles of existing
                                ' props within 10 units that use Target's model. Stage 8 can then
                                ' tell a newly appeared prop from one that was already there.
                                ResetList(_decalIds)
                                ' Each prop is checked inside its own Try. An exception from one
                                ' prop drops only that prop and does not stop the loop.
                                For Each nearbyProp As GTA.Prop In PropSearch.Invoke(PositionReader.Read(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), PositionReader.Position), 10.0F, ModelLoader2.Invoke(Target, ModelLoader2.Model), PropSearch.GetNearbyProps)
                                    Try
                                        If EntityChecker.Invoke(nearbyProp, EntityChecker.ExistsCheck) Then
                                            _decalIds.Add(EntityKeys.Invoke(nearbyProp, EntityKeys.Handle))
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Next
                                ' The front-left door action follows the snapshot, and _spawnTime
                                ' is reset for stage 8's 50 ms window.
                                DoorActions.Invoke(Target, GTA.VehicleDoor.FrontLeftDoor, DoorActions.Action)
                                _spawnTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf _completed = 8 Then
                            ' foundProp stays Nothing unless a prop within 5 units uses Target's
                            ' model, exists, and has a handle absent from the stage-7 snapshot.
                            ' The first such prop wins.
                            Dim foundProp As GTA.Prop = Nothing
                            For Each candidate As GTA.Prop In PropSearch.Invoke(PositionReader.Read(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), PositionReader.Position), 5.0F, ModelLoader2.Invoke(Target, ModelLoader2.Model), PropSearch.GetNearbyProps)
                                Try
                                    ' If an exception is thrown while testing a candidate, the
                                    ' candidate is skipped.
                                    Dim isNew As Boolean = EntityChecker.Invoke(candidate, EntityChecker.ExistsCheck) AndAlso Not _decalIds.Contains(EntityKeys.Invoke(candidate, EntityKeys.Handle))
                                    If isNew Then
                                        foundProp = candidate
                                        Exit For
                                    End If
                                Catch ex As Exception
                                End Try
                            Next
                            ' The force is applied on each stage-8 call that finds a new prop.
                            ' Because finding one also ends the stage below, in practice that is a
                            ' single call.
                            If EntityChecker.Invoke(foundProp, EntityChecker.ExistsCheck) Then
                                EffectPlayer.Invoke(foundProp, ModelLookup.Invoke(Me, ModelLookup.PlayerPed), 1000, EffectPlayer.Effect)
                                EffectPlayer.Invoke(foundProp, Target, 1000, EffectPlayer.Effect)
                                ' direction is the normalized vector from Target's position to the
                                ' world point given by VectorFactory's offset on Target. For
                                ' example, an offset point one unit straight out of Target's side
                                ' gives a unit vector pointing that way.
                                Dim direction As GTA.Math.Vector3 = VectorMath.Invoke(VectorOps.Invoke(BoneOps.Invoke(Target, VectorFactory.Invoke(VectorFactory.Offset), BoneOps.OffsetToWorld), PositionReader.Read(Target, PositionReader.Position), VectorOps.Subtract), VectorMath.Normalize)
                                ' Force equals Target's velocity plus direction times 27. For
                                ' example, a velocity of (10,0,0) with direction (0,1,0) gives
                                ' (10,27,0), applied at SKEL_ROOT with 500.
                                AttachmentFactory.Invoke(foundProp, VectorOps.Invoke(PositionReader.Read(Target, PositionReader.Velocity), FloatMath.Invoke(direction, 27.0F, FloatMath.Multiply), VectorOps.Add), 500, GTA.Bone.SKEL_ROOT, "", AttachmentFactory.ApplyForce)
                            End If
                            ' Stage 8 ends after more than 50 ms, when _isActive is set, or as
                            ' soon as a new prop was found on this call.
                            If TimeSpanMath.Invoke(TimeMath.Invoke(ClockHelper.Invoke(ClockHelper.NowSlot), _spawnTime, TimeMath.SubtractCall), TimeSpanMath.TotalMillisecondsSlot) > 50.0 OrElse _isActive OrElse EntityChecker.Invoke(foundProp, EntityChecker.ExistsCheck) Then
                                _completed = 9
                                _spawnTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                            End If

                        ElseIf _completed = 9 Then
                            ' The transition to stage 10 is where _carriedPed is released. The
                            ' handling depends on _mode.
                            If Not EntityCheck.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), 0.24, EntityCheck.AnimCheck2) Then
                                _completed = 10
                                ' Dispatcher is called with the PedFlag and False, which pairs
                                ' with the True call made at stage 4.
                                If EntityChecker.Invoke(_carriedPed, EntityChecker.ExistsCheck) Then
                                    Dispatcher.Invoke(_carriedPed, False, Dispatcher.PedFlag)
                                    EffectPlayer.Invoke(_carriedPed, Target, 1000, EffectPlayer.Effect)
                                    EffectPlayer.Invoke(_carriedPed, ModelLookup.Invoke(Me, ModelLookup.PlayerPed), 1000, EffectPlayer.Effect)
                                    ' In carry mode the ped is detached, its tasks are cleared and
                                    ' it is given Target's velocity. It is then told to follow the
                                    ' owner with True, and the one-second fading follow-up is
                                    ' armed.
                                    If _mode = TMode.carry Then
                                        Dispatcher.Invoke(Me, False, Dispatcher.OwnerFlag)
                                        EntityCleanup.Invoke(_carriedPed, EntityCleanup.Detach)
                                        EffectPlayer.Invoke(_carriedPed, Target, 1000, EffectPlayer.Effect)
                                        EffectPlayer.Invoke(_carriedPed, ModelLookup.Invoke(Me, ModelLookup.PlayerPed), 1000, EffectPlayer.Effect)
                                        AnimationPlayer2.Invoke(BoneLookup.Invoke(_carriedPed, BoneLookup.Tasks), AnimationPlayer2.ClearAll)
                                        EntityActions.Invoke(_carriedPed, PositionReader.Read(Target, PositionReader.Velocity), EntityActions.SetVelocity)
                                        FollowTasks.Invoke(DirectCast(_context, PedContext).Owner, _carriedPed, True, FollowTasks.Follow)
                                        _isFading = True
                                        _endTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                                        ' The context is marked only when IsActive2 is false and
                                        ' Target's speed is above 20. For example, a velocity of
                                        ' (15,15,0) has length about 21.2, so it qualifies.
                                        If Not DirectCast(_context, PedContext).IsActive2 AndAlso VectorDistance2.Invoke(PositionReader.Read(Target, PositionReader.Velocity), VectorDistance2.Length) > 20.0F Then
                                            EntityMarker.Invoke(_context, EntityMarker.MarkContext)
                                        End If
                                    ElseIf _mode = TMode.ripOff OrElse _mode = TMode.grab OrElse _mode = TMode.enterVeh Then
                                        ' In ripOff, grab and enterVeh modes the ped is first
                                        ' detached and the effect pair is applied.
                                        EntityCleanup.Invoke(_carriedPed, EntityCleanup.Detach)
                                        EffectPlayer.Invoke(_carriedPed, Target, 1000, EffectPlayer.Effect)
                                        EffectPlayer.Invoke(_carriedPed, ModelLookup.Invoke(Me, ModelLookup.PlayerPed), 1000, EffectPlayer.Effect)
                                        ' Grab is the only one of these three modes without the
                                        ' windmill ragdoll here. Its ragdoll is applied later in
                                        ' its own branch.
                                        If Not (_mode = TMode.grab) Then
                                            PedRagdoll.Invoke(_carriedPed, 1000, 1000, Game.Animation.TRagdollType.arms_windMill, True, True, False, PedRagdoll.Ragdoll)
                                        End If
                                        ' ripOff and enterVeh push the ped with Target's velocity
                                        ' plus the outward direction times 15, at strength 300.
                                        ' This is weaker than the 27 and 500 used for the prop.
                                        If _mode = TMode.ripOff OrElse _mode = TMode.enterVeh Then
                                            Dim pushDirection As GTA.Math.Vector3 = VectorMath.Invoke(VectorOps.Invoke(BoneOps.Invoke(Target, VectorFactory.Invoke(VectorFactory.Offset), BoneOps.OffsetToWorld), PositionReader.Read(Target, PositionReader.Position), VectorOps.Subtract), VectorMath.Normalize)
                                            AttachmentFactory.Invoke(_carriedPed, VectorOps.Invoke(PositionReader.Read(Target, PositionReader.Velocity), FloatMath.Invoke(pushDirection, 15.0F, FloatMath.Multiply), VectorOps.Add), 300, GTA.Bone.SKEL_ROOT, "", AttachmentFactory.ApplyForce)
                                            ' Of ripOff and enterVeh, only ripOff can mark the
                                            ' context, under the same IsActive2 and speed-above-20
                                            ' rule.
                                            If _mode = TMode.ripOff AndAlso Not DirectCast(_context, PedContext).IsActive2 AndAlso VectorDistance2.Invoke(PositionReader.Read(Target, PositionReader.Velocity), VectorDistance2.Length) > 20.0F Then
                                                EntityMarker.Invoke(_context, EntityMarker.MarkContext)
                                            End If
                                        Else
                                            ' Only grab reaches this branch. It mirrors carry, but
                                            ' adds a ragdoll and passes False to FollowTasks, and
                                            ' it also arms the fading follow-up.
                                            Dispatcher.Invoke(Me, False, Dispatcher.OwnerFlag)
                                            EntityCleanup.Invoke(_carriedPed, EntityCleanup.Detach)
                                            EffectPlayer.Invoke(_carriedPed, Target, 1000, EffectPlayer.Effect)
                                            EffectPlayer.Invoke(_carriedPed, ModelLookup.Invoke(Me, ModelLookup.PlayerPed), 1000, EffectPlayer.Effect)
                                            AnimationPlayer2.Invoke(BoneLookup.Invoke(_carriedPed, BoneLookup.Tasks), AnimationPlayer2.ClearAll)
                                            EntityActions.Invoke(_carriedPed, PositionReader.Read(Target, PositionReader.Velocity), EntityActions.SetVelocity)
                                            PedRagdoll.Invoke(_carriedPed, 1000, 1000, Game.Animation.TRagdollType.arms_windMill, True, True, False, PedRagdoll.Ragdoll)
                                            FollowTasks.Invoke(DirectCast(_context, PedContext).Owner, _carriedPed, False, FollowTasks.Follow)
                                            _isFading = True
                                            _endTime = ClockHelper.Invoke(ClockHelper.NowSlot)
                                            If Not DirectCast(_context, PedContext).IsActive2 AndAlso VectorDistance2.Invoke(PositionReader.Read(Target, PositionReader.Velocity), VectorDistance2.Length) > 20.0F Then
                                                EntityMarker.Invoke(_context, EntityMarker.MarkContext)
                                            End If
                                        End If
                                        ' Damage applies to ripOff and enterVeh only. Each reads
                                        ' its own setting, and the damage call is skipped when
                                        ' that setting is zero or negative.
                                        If EntityChecker.Invoke(_carriedPed, EntityChecker.ExistsCheck) Then
                                            If _mode = TMode.ripOff Then
                                                ' The amount is ReachDistance passed through
                                                ' MathUtil2's RoundSlot, then truncated by Fix and
                                                ' converted with CInt. PedDamage receives it along
                                                ' with the player ped as the source.
                                                If DirectCast(DirectCast(_context, PedContext).Config, PedSettings).ReachDistance > 0.0 Then
                                                    PedDamage.Invoke(_context, _carriedPed, CInt(Fix(MathUtil2.Invoke(DirectCast(DirectCast(_context, PedContext).Config, PedSettings).ReachDistance, MathUtil2.RoundSlot))), ModelLookup.Invoke(Me, ModelLookup.PlayerPed), False, -1.0, PedDamage.Damage)
                                                End If
                                            ElseIf _mode = TMode.enterVeh Then
                                                If DirectCast(DirectCast(_context, PedContext).Config, PedSettings).StrikeForce > 0.0 Then
                                                    PedDamage.Invoke(_context, _carriedPed, CInt(Fix(MathUtil2.Invoke(DirectCast(DirectCast(_context, PedContext).Config, PedSettings).StrikeForce, MathUtil2.RoundSlot))), ModelLookup.Invoke(Me, ModelLookup.PlayerPed), False, -1.0, PedDamage.Damage)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        ElseIf _completed = 10 Then
                            ' Stage 10 waits for the 0.18 threshold. It then detaches the player
                            ' ped and calls Dispatcher with False. _completed is not changed here,
                            ' so the 2000 ms timeout still covers this stage.
                            If Not EntityCheck.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), TextTable.Get(14876, TextTable.Source), TextTable.Get(96190, TextTable.Source), 0.18, EntityCheck.AnimCheck2) Then
                                EntityCleanup.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), EntityCleanup.Detach)
                                ' Only enterVeh ends with the player warped into the driver seat.
                                ' The stage-1 shortcut does the same thing without the animation
                                ' stages.
                                If _mode = TMode.enterVeh Then
                                    SeatTasks.Invoke(BoneLookup.Invoke(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), BoneLookup.Tasks), Target, GTA.VehicleSeat.Driver, SeatTasks.WarpIntoVehicle)
                                End If
                                Dispatcher.Invoke(Me, False, Dispatcher.OwnerFlag)
                            End If
                        End If
                    End If

                    ' _isFading is set only by the carry and grab branches at stage 9. At that
                    ' point _endTime is set, and this block fires once after it.
                    If _isFading Then
                        ' More than 1000 ms must pass after _endTime. _isFading is cleared before
                        ' the mode check, so the block cannot fire a second time even if the check
                        ' fails.
                        If TimeSpanMath.Invoke(TimeMath.Invoke(ClockHelper.Invoke(ClockHelper.NowSlot), _endTime, TimeMath.SubtractCall), TimeSpanMath.TotalMillisecondsSlot) > 1000.0 Then
                            _isFading = False
                            ' The follow is reapplied only for carry or grab, only when
                            ' ActionCheck passes on the context's Data, and only if the ped still
                            ' exists.
                            If (_mode = TMode.carry OrElse _mode = TMode.grab) AndAlso ActionCheck.Invoke(DirectCast(_context, PedContext).Data, ActionCheck.CheckTarget) Then
                                If EntityChecker.Invoke(_carriedPed, EntityChecker.ExistsCheck) Then
                                    AnimationPlayer2.Invoke(BoneLookup.Invoke(_carriedPed, BoneLookup.Tasks), AnimationPlayer2.ClearAll)
                                    EntityActions.Invoke(_carriedPed, PositionReader.Read(ModelLookup.Invoke(Me, ModelLookup.PlayerPed), PositionReader.Velocity), EntityActions.SetVelocity)
                                    ' This call uses the player ped's velocity, not the vehicle's.
                                    ' _mode = TMode.carry reproduces the True for carry and False
                                    ' for grab passed at stage 9.
                                    FollowTasks.Invoke(DirectCast(_context, PedContext).Owner, _carriedPed, _mode = TMode.carry, FollowTasks.Follow)
                                End If
                            End If
                        End If
                    End If
                End Sub

            End Class
        End Class
    End Class
End Namespace
