' Builds and drives timed wound effects on a ConvoyMember's ped. BuildWounds fills the member's
' _records list with PedRecord2 entries, each tied to a skeleton bone with an offset, a slightly
' randomised rotation and a delay value. UpdateWounds runs its body once, applying damage and
' effects and handing every record to ControlUtil. Each PedRecord2 moves from stage 1 (waiting) to
' stage 2 (a burst and a possible ground splatter) to stage 3 (a new rising particle every 300 ms)
' as UpdateStage is called repeatedly. Each record keeps its own InstanceHolder particles, which
' rise for one second before ending. SpawnSplatter marks a record visible, and after that
' UpdateStage throws instead of advancing.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class ConvoyMember

            ''' <summary>
            ''' Adds eleven wounds in a fixed order: two on SKEL_Spine0, two on SKEL_Spine3, one on
            ''' the head, one on each thigh and calf, and two at the feet. Each record is created
            ''' with Me as its parent so it can later read this member's Ped. The pitch and roll
            ''' jitter is 5.0 times a Chance draw, so a draw of 0.4 tilts by 2 degrees.
            ''' </summary>
            Private Sub BuildWounds()
                Dim wound As PedRecord2

                ' This first record never sets _lifetimeSeconds, so it keeps the Integer default
                ' of 0. In stage 1 it therefore passes its wait on the first update that finds any
                ' elapsed time.
                wound = New PedRecord2(Me)
                wound._bone = Bone.SKEL_Spine0
                wound._offset = New Vector3(-0.185F, 0, 0.112F)
                wound._rotation = New Vector3(CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), 90, CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                _records.Add(wound)

                wound = New PedRecord2(Me)
                wound._bone = Bone.SKEL_Spine0
                wound._offset = New Vector3(-0.185F, 0, -0.112F)
                wound._rotation = New Vector3(CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), 90, CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                ' Later records get larger _lifetimeSeconds values (50 up to 250), so their
                ' stage-1 waits finish in a staggered order rather than all at once.
                wound._lifetimeSeconds = 50
                _records.Add(wound)

                wound = New PedRecord2(Me)
                wound._bone = Bone.SKEL_Spine3
                wound._offset = New Vector3(-0.185F, 0, -0.112F)
                ' Only this record adds 180 to the pitch, flipping the effect relative to its
                ' SKEL_Spine3 twin below, which uses yaw 45 instead of -45.
                wound._rotation = New Vector3(CSng(180.0 + 5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), -45, CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                wound._lifetimeSeconds = 100
                _records.Add(wound)

                wound = New PedRecord2(Me)
                wound._bone = Bone.SKEL_Spine3
                wound._offset = New Vector3(-0.185F, 0, -0.112F)
                wound._rotation = New Vector3(CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), 45, CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                wound._lifetimeSeconds = 150
                _records.Add(wound)

                wound = New PedRecord2(Me)
                wound._bone = Bone.SKEL_Head
                wound._offset = New Vector3(-0.55F, 0, 0)
                wound._rotation = New Vector3(CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), 90, CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                wound._lifetimeSeconds = 50
                _records.Add(wound)

                wound = New PedRecord2(Me)
                wound._bone = Bone.SKEL_L_Thigh
                wound._offset = New Vector3(0.398F, 0, 0)
                wound._rotation = New Vector3(CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), -90, CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                wound._lifetimeSeconds = 200
                _records.Add(wound)

                wound = New PedRecord2(Me)
                wound._bone = Bone.SKEL_R_Thigh
                wound._offset = New Vector3(0.398F, 0, 0)
                wound._rotation = New Vector3(CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), -90, CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                wound._lifetimeSeconds = 200
                _records.Add(wound)

                wound = New PedRecord2(Me)
                wound._bone = Bone.SKEL_L_Calf
                wound._offset = New Vector3(0.55F, 0, 0)
                ' The two calves use yaw -100 and -80 rather than the -90 used for the thighs, so
                ' the pair is not mirrored exactly.
                wound._rotation = New Vector3(CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), -100, CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                wound._lifetimeSeconds = 250
                _records.Add(wound)

                wound = New PedRecord2(Me)
                wound._bone = Bone.SKEL_R_Calf
                wound._offset = New Vector3(0.55F, 0, 0)
                wound._rotation = New Vector3(CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), -80, CSng(5.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                wound._lifetimeSeconds = 250
                _records.Add(wound)

                'Feet
                wound = New PedRecord2(Me)
                ' Foot wounds are attached to SKEL_ROOT rather than to the foot bones. Their
                ' offset is the foot's current world position converted into the ped's local
                ' offset, captured only once here, so later foot movement does not change it.
                wound._bone = Bone.SKEL_ROOT
                wound._offset = BoneOps.GetOffset(Ped, BoneReader.GetBonePosition(Ped, Bone.SKEL_R_Foot, BoneReader.GetBonePositionHandle), BoneOps.GetOffsetHandle)
                ' X and Y are scaled by 0.5 plus a quarter of a Chance draw, and Z keeps its
                ' value. For example, a draw of 0.4 gives a factor of 0.6, so an X of 0.2 becomes
                ' 0.12 and the point moves partway from the foot toward the root.
                wound._offset.X = CSng(wound._offset.X * (0.5 + Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle) * 0.25))
                wound._offset.Y = CSng(wound._offset.Y * (0.5 + Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle) * 0.25))
                ' Foot rotations get jitter on all three axes, up to 10 times the draw, instead of
                ' the fixed yaw used by the bone-attached wounds.
                wound._rotation = New Vector3(CSng(10.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), CSng(10.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), CSng(10.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                wound._lifetimeSeconds = 15
                _records.Add(wound)

                wound = New PedRecord2(Me)
                wound._bone = Bone.SKEL_ROOT
                wound._offset = BoneOps.GetOffset(Ped, BoneReader.GetBonePosition(Ped, Bone.SKEL_L_Foot, BoneReader.GetBonePositionHandle), BoneOps.GetOffsetHandle)
                wound._offset.X = CSng(wound._offset.X * (0.5 + Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle) * 0.25))
                wound._offset.Y = CSng(wound._offset.Y * (0.5 + Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle) * 0.25))
                wound._rotation = New Vector3(CSng(10.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), CSng(10.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)), CSng(10.0 * Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)))
                wound._lifetimeSeconds = 25
                _records.Add(wound)
            End Sub

            ''' <summary>
            ''' _isFinished makes the body run at most once per member, so a repeat call leaves the
            ''' damage, sound and record hand-off untouched.
            ''' </summary>
            Public Sub UpdateWounds()
                If Not _isFinished Then
                    ' The flag is set before any call below. If one of those calls throws, a retry
                    ' still will not apply the damage a second time.
                    _isFinished = True
                    ' The damage amount is the HoverHeight of the PedSettings held in the
                    ' context's Config, rounded with MathUtil2.Round and converted to Integer.
                    PedDamage.Apply(_attacker, DirectCast(Ped, GTA.Ped), CInt(MathUtil2.Round(DirectCast(DirectCast(_attacker, PedContext).Config, PedSettings).HoverHeight, MathUtil2.RoundHandle)), Nothing, True, -1.0, PedDamage.ApplyHandle)

                    ' The animation plays only when a hit is pending. The records are handed off
                    ' either way.
                    If _hasPendingHit Then
                        AnimationPlayer2.Play(Ped, AnimationPlayer2.PlayHandle)
                    End If

                    ' Every record built by BuildWounds goes to ControlUtil through RecordHandle.
                    ' If BuildWounds has not run yet, _records is empty and no wound is processed.
                    For Each record As PedRecord2 In _records
                        ControlUtil.Invoke(record, ControlUtil.RecordHandle)
                    Next

                    ' The played text joins a root value, a fixed text entry, a numbered entry and
                    ' another fixed entry. The numbered entry is drawn by RandomPicker with bounds
                    ' 1 and 4, so the line can vary between calls.
                    BlipApi.Play(DialogBuilder.Concat(HashBuilder.GetRoot(HashBuilder.GetRootHandle), TextTable.GetText(50680, TextTable.GetTextHandle), TextTable.GetText(RandomPicker.NextInt(PedBehaviorScript.ChannelHandle, 1, 4, RandomPicker.NextIntHandle), TextTable.NumberTextHandle), TextTable.GetText(43556, TextTable.GetTextHandle), DialogBuilder.ConcatHandle),
                                 DirectCast(Ped, Entity), False, 1.0, 55.0, False, False, 0.0, BlipApi.PlayHandle)

                    ' The message is sent only when ActionCheck fails for this ped and the ped is
                    ' not the player's current character.
                    If Not ActionCheck.Check(Ped, ActionCheck.CheckHandle) Then
                        If Not EntityComparer.AreEqual(DirectCast(Ped, Entity), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.GetPlayerHandle), ModelLookup.GetCharacterHandle), EntityComparer.AreEqualHandle) Then
                            MessageSender.Send(Ped, MessageSender.SendHandle)
                        End If
                    End If

                    ' The existence check keeps SetState from being called on a ped that has
                    ' already been removed.
                    If EntityChecker.Exists(DirectCast(Ped, Entity), EntityChecker.ExistsHandle) Then
                        AnimationControl.SetState(Ped, False, AnimationControl.SetStateHandle)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Takes Object and casts it to List(Of PedRecord2). Any other list type raises
            ''' InvalidCastException, and Nothing leads to a NullReferenceException on Count.
            ''' </summary>
            Friend Shared Function GetWoundCount(records As Object) As Integer
                Return (CType(records, List(Of PedRecord2)).Count)
            End Function
        End Class

        Partial Friend Class PedRecord2

            ''' <summary>
            ''' Holds the owning ConvoyMember as Object. Every use casts it back to read Ped.
            ''' </summary>
            Private _parentSet As Object
            ''' <summary>
            ''' Holds the EntityHolder for the effect prop. Its HeldEntity is attached to the ped in
            ''' stage 2 and has particles started on it.
            ''' </summary>
            Private _targetPed As Object
            Public _bone As Bone
            Public _offset As Vector3
            Public _rotation As Vector3
            Public _lifetimeSeconds As Integer
            ''' <summary>
            ''' Stage 0 is idle until Start, 1 waits for the delay, 2 waits 200 ms, and 3 repeats
            ''' every 300 ms. UpdateStage never moves the stage back or beyond 3.
            ''' </summary>
            Private _stage As Short
            ''' <summary>
            ''' Reset at each stage change and at each stage-3 tick, so every wait is measured from
            ''' the latest transition.
            ''' </summary>
            Private _stageStartTime As Date
            ''' <summary>
            ''' Particles spawned during stage 3. They are removed only when their update throws.
            ''' </summary>
            Private _particles As List(Of InstanceHolder)
            ''' <summary>
            ''' Set by SpawnSplatter. Once it is true, UpdateStage throws on every call.
            ''' </summary>
            Public _isVisible As Boolean

            ''' <summary>A wound of parent; its effect prop is requested at once and used from stage 1 on.</summary>
            Public Sub New(parent As ConvoyMember)
                _parentSet = parent
                _particles = New List(Of InstanceHolder)
                ' The prop is requested as soon as the record exists, so it has time to load
                ' before stage 1 checks HeldEntity.
                _targetPed = New Global.Game.Animation.EntityHolder(Global.Game.Animation.PropModel, Global.Game.Animation.EntityHolder.TEntType.Props, New Vector3(), New Vector3(), False)
                _stage = 0
            End Sub

            ''' <summary>Starts the wound: stage 1 waits _lifetimeSeconds before the first burst.</summary>
            Public Sub Start()
                _stage = 1
                _stageStartTime = ClockHelper.GetNow(ClockHelper.GetNowHandle)
            End Sub

            ''' <summary>
            ''' Meant to be called repeatedly. Each call advances at most one stage and then updates
            ''' all live particles.
            ''' </summary>
            Public Sub UpdateStage()
                Dim currentTime As Date
                Dim elapsed As TimeSpan

                ' This guard runs before any stage work, so a visible record neither advances nor
                ' updates its particles.
                If _isVisible Then
                    Throw New Exception(TextTable.GetText(50746, TextTable.GetTextHandle))
                End If

                If _stage = 1 Then
                    currentTime = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                    elapsed = TimeMath.Subtract(currentTime, _stageStartTime, TimeMath.SubtractHandle)
                    ' The elapsed total milliseconds are compared directly with _lifetimeSeconds.
                    ' With a value of 50, the burst waits for just over 50 elapsed milliseconds.
                    If TimeSpanMath.GetTotalMilliseconds(elapsed, TimeSpanMath.GetTotalMillisecondsHandle) > _lifetimeSeconds Then
                        ' If the prop entity does not exist yet, the record stays in stage 1 and
                        ' retries on the next call, with its start time unchanged.
                        If EntityChecker.Exists(DirectCast(DirectCast(_targetPed, Global.Game.Animation.EntityHolder).HeldEntity, Entity), EntityChecker.ExistsHandle) Then
                            _stage = 2
                            _stageStartTime = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                            Dim bonePosition As Vector3 = BoneReader.GetBonePosition(DirectCast(_parentSet, ConvoyMember).Ped, _bone, BoneReader.GetBonePositionHandle)
                            ' Two effects are spawned at the raised bone position, with scales of
                            ' 0.55 and 1.0.
                            ExplosionSpawner.Spawn(DirectCast(Global.Game.Animation.EffectAnchor, Entity), TextTable.GetText(50768, TextTable.GetTextHandle), TextTable.GetText(12888, TextTable.GetTextHandle), VectorMath.Adjust(bonePosition, VectorMath.RaiseHandle), New Vector3(), 0.55, 1.0, ExplosionSpawner.SpawnHandle)
                            ExplosionSpawner.Spawn(DirectCast(Global.Game.Animation.EffectAnchor, Entity), TextTable.GetText(50826, TextTable.GetTextHandle), TextTable.GetText(50846, TextTable.GetTextHandle), VectorMath.Adjust(bonePosition, VectorMath.RaiseHandle), New Vector3(), 1.0, 1.0, ExplosionSpawner.SpawnHandle)
                            Dim groundPosition As Vector3 = VectorMath.Adjust(bonePosition, VectorMath.GroundHandle)
                            ' The decal is placed only when the bone is less than 1 unit above the
                            ' ground point found under it, so a wound high in the air leaves no
                            ' splatter.
                            If bonePosition.Z - groundPosition.Z < 1 Then
                                ' The size is 1.5 plus a draw, for example 1.9 for a draw of 0.4,
                                ' and it is used for both width and height.
                                Dim splatterSize As Double = 1.5 + Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)
                                DecalEmitter.Emit(groundPosition, Global.Game.Animation.TDecalTypes.splatters_blood2, splatterSize, splatterSize, 20.0, 1.0, 0.85, 0.92, 1.0, DecalEmitter.EmitHandle)
                            End If
                        End If
                    End If
                ElseIf _stage = 2 Then
                    currentTime = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                    elapsed = TimeMath.Subtract(currentTime, _stageStartTime, TimeMath.SubtractHandle)
                    ' The fixed 200 ms pause between the burst and the attachment does not depend
                    ' on _lifetimeSeconds.
                    If TimeSpanMath.GetTotalMilliseconds(elapsed, TimeSpanMath.GetTotalMillisecondsHandle) > 200 Then
                        _stage = 3
                        _stageStartTime = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                        ' The prop is attached to the bone index of this record's _bone, using the
                        ' _offset and _rotation chosen in BuildWounds.
                        EntityLinker.Attach(DirectCast(DirectCast(_targetPed, Global.Game.Animation.EntityHolder).HeldEntity, Entity), DirectCast(DirectCast(_parentSet, ConvoyMember).Ped, Entity), 0,
                                            BoneIndexer.GetIndex(DirectCast(_parentSet, ConvoyMember).Ped, _bone, BoneIndexer.GetIndexHandle), _offset, _rotation,
                                            False, False, False, True, True, False, EntityLinker.AttachHandle)
                        ' The looped effect started on the prop is passed to ParticleTimer along
                        ' with the prop itself and a duration of 10000.
                        ParticleTimer.Run(ParticleFactory.StartOnEntity(DirectCast(DirectCast(_targetPed, Global.Game.Animation.EntityHolder).HeldEntity, Entity), TextTable.GetText(50868, TextTable.GetTextHandle), TextTable.GetText(12928, TextTable.GetTextHandle), New Vector3(0, 0, 0), New Vector3(0, 0, 0), 1.0, 1.0, False, -1, Nothing, -1.0, -1.0, True, ParticleFactory.StartOnEntityHandle),
                                               DirectCast(DirectCast(_targetPed, Global.Game.Animation.EntityHolder).HeldEntity, Entity), 10000, -1.0, -1.0, True, ParticleTimer.ScheduleHandle)
                    End If
                ElseIf _stage = 3 Then
                    currentTime = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                    elapsed = TimeMath.Subtract(currentTime, _stageStartTime, TimeMath.SubtractHandle)
                    ' Stage 3 has no exit. Every 300 ms after the last tick it adds another
                    ' particle at the current raised bone position, so the list keeps growing
                    ' while the record updates.
                    If TimeSpanMath.GetTotalMilliseconds(elapsed, TimeSpanMath.GetTotalMillisecondsHandle) > 300 Then
                        _stageStartTime = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                        Dim particle As InstanceHolder = New InstanceHolder(VectorMath.Adjust(BoneReader.GetBonePosition(DirectCast(_parentSet, ConvoyMember).Ped, _bone, BoneReader.GetBonePositionHandle), VectorMath.RaiseHandle))
                        _particles.Add(particle)
                    End If
                End If

                ' The loop runs backward so that RemoveAt does not shift entries that have not
                ' been visited yet. An entry whose update throws is dropped, and the other entries
                ' are unaffected.
                For index As Integer = _particles.Count - 1 To 0 Step -1
                    Try
                        ControlUtil.Invoke(_particles(index), ControlUtil.ParticleHandle)
                    Catch ex As Exception
                        _particles.RemoveAt(index)
                    End Try
                Next
            End Sub

            ''' <summary>
            ''' Sets _isVisible first. From then on, UpdateStage calls on this record throw.
            ''' </summary>
            Public Sub SpawnSplatter()
                _isVisible = True
                AlertSystem.Toggle(_targetPed, False, AlertSystem.ToggleHandle)

                Dim bonePosition As Vector3 = BoneReader.GetBonePosition(DirectCast(_parentSet, ConvoyMember).Ped, _bone, BoneReader.GetBonePositionHandle)
                Dim groundPosition As Vector3 = VectorMath.Adjust(bonePosition, VectorMath.GroundHandle)
                ' Uses the same 1-unit ground check as stage 1, but with a larger base size of 2.5
                ' and the splatters_blood decal type.
                If bonePosition.Z - groundPosition.Z < 1 Then
                    Dim splatterSize As Double = 2.5 + Chance.NextDouble(PedBehaviorScript.ChannelHandle, Chance.NextDoubleHandle)
                    DecalEmitter.Emit(groundPosition, Global.Game.Animation.TDecalTypes.splatters_blood, splatterSize, splatterSize, 20.0, 1.0, 0.85, 0.92, 1.0, DecalEmitter.EmitHandle)
                End If

                ' The two bursts are spawned only when ModelLoader reports ready. Their first
                ' scale is 0.35, compared with 0.55 in stage 1.
                If ModelLoader.IsReady(ModelLoader.IsReadyHandle) Then
                    ExplosionSpawner.Spawn(DirectCast(Global.Game.Animation.EffectAnchor, Entity), TextTable.GetText(50768, TextTable.GetTextHandle), TextTable.GetText(12888, TextTable.GetTextHandle), VectorMath.Adjust(BoneReader.GetBonePosition(DirectCast(_parentSet, ConvoyMember).Ped, _bone, BoneReader.GetBonePositionHandle), VectorMath.RaiseHandle), New Vector3(), 0.35, 1.0, ExplosionSpawner.SpawnHandle)
                    ExplosionSpawner.Spawn(DirectCast(Global.Game.Animation.EffectAnchor, Entity), TextTable.GetText(50826, TextTable.GetTextHandle), TextTable.GetText(50846, TextTable.GetTextHandle), VectorMath.Adjust(BoneReader.GetBonePosition(DirectCast(_parentSet, ConvoyMember).Ped, _bone, BoneReader.GetBonePositionHandle), VectorMath.RaiseHandle), New Vector3(), 1.0, 1.0, ExplosionSpawner.SpawnHandle)
                End If
            End Sub

            Partial Friend Class InstanceHolder

                ''' <summary>
                ''' Start time used to measure the particle's one-second rise.
                ''' </summary>
                Private _startTime As Date
                Private _position As Vector3
                ''' <summary>
                ''' Set to 0 before the effect starts, then replaced by the handle that
                ''' StartOnEntity returns.
                ''' </summary>
                Private _particleHandle As Integer

                Public Sub New(position As Vector3)
                    Diagnostics2.Run(Diagnostics2.FirstHandle)
                    Diagnostics2.Run(Diagnostics2.SecondHandle)
                    _particleHandle = 0
                    _position = position
                    _startTime = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                    ' The effect is started relative to EffectAnchor at _position with scale 1.0
                    ' and 0.15 as the following argument.
                    _particleHandle = ParticleFactory.StartOnEntity(DirectCast(Global.Game.Animation.EffectAnchor, Entity), TextTable.GetText(95818, TextTable.GetTextHandle), TextTable.GetText(12952, TextTable.GetTextHandle), _position, New Vector3(), 1.0, 0.15, False, -1, Nothing, -1.0, -1.0, True, ParticleFactory.StartOnEntityHandle)
                End Sub

                Public Sub UpdateParticle()
                    Dim currentTime As Date = ClockHelper.GetNow(ClockHelper.GetNowHandle)
                    Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, _startTime, TimeMath.SubtractHandle)
                    ' Progress is elapsed milliseconds divided by 1000, giving 0 at creation and 1
                    ' after one second.
                    Dim progress As Double = TimeSpanMath.GetTotalMilliseconds(elapsed, TimeSpanMath.GetTotalMillisecondsHandle) / 1000

                    ' Once a second has passed, the handle goes to ParticleTimer with 500 and
                    ' 0.15. The exception that follows is how the owning record's update loop
                    ' learns to drop this entry.
                    If progress >= 1 Then
                        ParticleTimer.Run(_particleHandle, ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.GetPlayerHandle), ModelLookup.GetCharacterHandle), 500, -1.0, 0.15, True, ParticleTimer.ScheduleHandle)
                        Throw New Exception(TextTable.GetText(26404, TextTable.GetTextHandle))
                    End If

                    ' The effect moves straight up by 0.2 times progress. At 500 ms, progress is
                    ' 0.5, so it sits 0.1 above _position.
                    ParticleMover.SetOffset(_particleHandle,
                                            VectorOps.Add(_position, FloatMath.Multiply(FloatMath.Multiply(VectorFactory.GetUp(VectorFactory.GetUpHandle), CSng(progress), FloatMath.MultiplyHandle), 0.2F, FloatMath.MultiplyHandle), VectorOps.AddHandle),
                                            New Vector3(), ParticleMover.SetOffsetHandle)
                End Sub
            End Class
        End Class

    End Class
End Namespace
