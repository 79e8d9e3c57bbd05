' Runs one tick of a staged sequence in which a held ped and a target entity go through an
' animation, prop attachment, effects, a ragdoll release and a final hand-over check. The integer
' Level selects the stage, from 2 to 9. Each call checks at most one stage's exit condition. When
' it is met, the stage moves Level forward, applies its side effects and usually stamps
' _lastUpdate so the next timed stage can measure its wait. Stages wait either for an elapsed-time
' total measured from _lastUpdate or for an EntityCheck on the animation with a fractional
' threshold. Stage 9 ends the sequence through Dispatcher.Finish.
Imports System.Runtime.CompilerServices
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Friend Class ChaseBehavior
                Inherits StateBase

                ''' <summary>
                ''' Called repeatedly, once per tick, by its owner. Each call does the facing step
                ''' below and then at most one stage transition, so a full run through the stages
                ''' takes many calls.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Friend Sub ProcessRagdollRecovery()
                    ' The facing and push step runs on every call before the stage dispatch, while
                    ' Level is below 7. It is skipped whenever the PedQuery check on HeldEntity
                    ' passes.
                    Dim shouldFace As Boolean = Level < 7 AndAlso Not PedQuery.Check(HeldEntity, PedQuery.Target)
                    If shouldFace Then
                        EffectPlayer.Play(CType(_targetEntity, GTA.Entity), CType(HeldEntity, GTA.Entity), 1000, EffectPlayer.Target)
                        ' One offset, half of a VectorFactory vector, feeds both BoneOps.Offset
                        ' calls below. The direction and the push therefore come from the same
                        ' point on the target.
                        Dim offset As Vector3 = FloatMath.Multiply(VectorFactory.Create(VectorFactory.SourceA), 0.5F, FloatMath.Target)
                        Dim spinePosition As Vector3 = BoneReader.GetPosition(CType(HeldEntity, GTA.Ped), GTA.Bone.SKEL_Spine3, BoneReader.Target)
                        ' The direction runs from the offset point on the target toward
                        ' HeldEntity's upper spine. VectorMath.Apply processes it before it goes
                        ' to PedEffects with strength 2.0.
                        Dim direction As Vector3 = VectorMath.Apply(VectorOps.Subtract(spinePosition, BoneOps.Offset(_targetEntity, offset, BoneOps.Target), VectorOps.Target), VectorMath.Target)
                        PedEffects.Apply(Context, direction, False, 2.0, PedEffects.Target)
                        ' Uses the same spine-minus-offset difference, passed through
                        ' FloatMath.Multiply with 5.0 instead of VectorMath.Apply. It is then
                        ' applied to the target entity itself.
                        EntityActions.Apply(_targetEntity, FloatMath.Multiply(VectorOps.Subtract(spinePosition, BoneOps.Offset(_targetEntity, offset, BoneOps.Target), VectorOps.Target), 5.0F, FloatMath.Target), EntityActions.TargetA)
                    End If

                    ' Stage 2 restarts the animation if it is not running. Otherwise it holds the
                    ' animation value and decides whether to move on to stage 3.
                    If Level = 2 Then
                        ' The TextTable entries 13486 and 52344 are the same pair used by every
                        ' animation call in this method, so all stages act on one animation.
                        Dim notPlaying As Boolean = Not EntityCheck.Check(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 1.0, EntityCheck.TargetA)
                        If notPlaying Then
                            ' The default flag is unk2_air. When IsActive2 is set, the raw value
                            ' 48 is used instead.
                            Dim flags As Game.Animation.animFlags = Game.Animation.animFlags.unk2_air
                            If CType(Context, PedContext).IsActive2 Then
                                flags = CType(48, Game.Animation.animFlags)
                            End If
                            ' The blend value scales with BlendSpeed, so a BlendSpeed of 1.5 gives
                            ' 4.0 × 1.5 = 6.0. The Return ends the tick, so the stage 2 advance
                            ' check only runs on a later call once the animation is reported as
                            ' playing.
                            PedAnimator.Play(CType(_targetEntity, GTA.Ped), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 4.0 * CType(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.228047511577606, True, "", -8.0, -1, False, PedAnimator.Target)
                            Return
                        End If
                        ' Keeps the animation value at 0.1 × BlendTarget on every tick that stage
                        ' 2 waits.
                        EntityAnimator.SetValue(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.1 * CType(Context, PedContext).BlendTarget, EntityAnimator.Target)
                        Dim advance As Boolean
                        ' Advances at once when IsActive2 is off or the Holder04 check passes.
                        ' Otherwise the elapsed total since _lastUpdate must exceed 300. That
                        ' timestamp is whatever was stored before stage 2 was entered.
                        If Not CType(Context, PedContext).IsActive2 OrElse Holder04.Check(Context, Holder04.Holder04Slot14) Then
                            advance = True
                        Else
                            Dim currentTime As Date = ClockHelper.GetNow(ClockHelper.NowSource)
                            Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, _lastUpdate, TimeMath.SubtractTarget)
                            advance = TimeSpanMath.Total(elapsed, TimeSpanMath.TotalTarget) > 300.0
                        End If
                        If advance Then
                            Level = 3
                            ' Stamps _lastUpdate after setting the value, because stage 3 measures
                            ' its wait from this moment.
                            EntityAnimator.SetValue(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.1 * CType(Context, PedContext).BlendTarget, EntityAnimator.Target)
                            _lastUpdate = ClockHelper.GetNow(ClockHelper.NowSource)
                        End If

                    ElseIf Level = 3 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.Check(Context, Holder04.Holder04Slot14)
                        End If
                        Dim currentTime As Date = ClockHelper.GetNow(ClockHelper.NowSource)
                        Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, _lastUpdate, TimeMath.SubtractTarget)
                        ' The wait scales with the Holder26 value: a value of 2 requires a total
                        ' above 125 × 2 = 250, and a value of 0 lets the stage pass on the first
                        ' tick.
                        Dim ready As Boolean = TimeSpanMath.Total(elapsed, TimeSpanMath.TotalTarget) > 125.0 * Holder26.GetValue(Context, Holder26.Holder26Slot01)
                        If ready Then
                            Level = 4
                            ' Sets the animation value to 0.9 × BlendTarget. This stage does not
                            ' stamp _lastUpdate, because stage 4 waits on the animation rather
                            ' than on time.
                            EntityAnimator.SetValue(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.9 * CType(Context, PedContext).BlendTarget, EntityAnimator.Target)
                            ' The prop held by _entity is attached only if it exists. It goes on
                            ' the target's right hand with a fixed offset and rotation, which
                            ' stage 7 reuses unchanged.
                            If EntityChecker.Exists(CType(CType(_entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecker.Target) Then
                                EntityLinker.Attach(CType(CType(_entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), CType(_targetEntity, GTA.Entity), 0, Global.BoneIndex.GetIndex(_targetEntity, GTA.Bone.SKEL_R_Hand, Global.BoneIndex.Target), New Vector3(0.122F, -0.005F, -0.022F), New Vector3(235.7F, 169.0F, -23.8F), False, False, False, True, True, False, EntityLinker.Target)
                                AnimationControl.SetState(CType(_entity, Game.Animation.EntityHolder).HeldEntity, False, AnimationControl.Target)
                                HotkeyBinder.Bind(CType(_entity, Game.Animation.EntityHolder).HeldEntity, 0, HotkeyBinder.Target)
                                ObjectChecks.Check(_targetEntity, ObjectChecks.Target)
                            End If
                        End If

                    ElseIf Level = 4 Then
                        ' Stage 4 ends when the EntityCheck with threshold 0.326… on the target's
                        ' animation returns false.
                        Dim finished As Boolean = Not EntityCheck.Check(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.326047511577606, EntityCheck.TargetA)
                        If finished Then
                            Level = 5
                            ' Acts on HeldEntity with a SourceB vector multiplied by 1.0. Stage 7
                            ' uses the same vector multiplied by 5.0 with a different target.
                            EntityActions.Apply(HeldEntity, FloatMath.Multiply(VectorFactory.Create(VectorFactory.SourceB), 1.0F, FloatMath.Target), EntityActions.TargetA)
                            ' Attaches HeldEntity to the prop at bone id 24817 with zero offsets.
                            EntityAttacher.Attach(CType(HeldEntity, GTA.Entity), CType(CType(_entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), 24817, 0, New Vector3(), New Vector3(), New Vector3(), False, 0.0, False, False, False, 0, EntityAttacher.Target)
                            PedTasks2.Run(CType(HeldEntity, GTA.Ped), PedTasks2.TargetA)
                            BlipApi.Show(BlipFactory.Create(HashBuilder.Create(HashBuilder.Factory), TextTable.GetText(96698, TextTable.Source), BlipFactory.Target), CType(HeldEntity, GTA.Entity), False, 0.85, 150.0, False, False, 0.0, BlipApi.Target)
                            ' Two identical effects are spawned on bone 57005 with rotations of
                            ' +90 and −90 about X, one facing each way. Stage 7 repeats the same
                            ' pair.
                            EffectSpawner2.Spawn(CType(HeldEntity, GTA.Entity), 57005, TextTable.GetText(54614, TextTable.Source), TextTable.GetText(20754, TextTable.Source), New Vector3(0.05F, 0.05F, 0.0F), New Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.Target)
                            EffectSpawner2.Spawn(CType(HeldEntity, GTA.Entity), 57005, TextTable.GetText(54614, TextTable.Source), TextTable.GetText(20754, TextTable.Source), New Vector3(0.05F, 0.05F, 0.0F), New Vector3(-90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.Target)
                            PedTasks2.Run(CType(HeldEntity, GTA.Ped), PedTasks2.TargetB)
                            ' Stamps _lastUpdate when stage 5 is entered.
                            _lastUpdate = ClockHelper.GetNow(ClockHelper.NowSource)
                        End If

                    ElseIf Level = 5 Then
                        ' Stage 5 uses a slightly later threshold, 0.343…, than stage 4's 0.326…
                        Dim finished As Boolean = Not EntityCheck.Check(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.343047511577606, EntityCheck.TargetA)
                        If finished Then
                            Level = 6
                            ' Unlike stages 2 to 4, this value is a fixed 0.15 and is not scaled
                            ' by BlendTarget.
                            EntityAnimator.SetValue(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.15, EntityAnimator.Target)
                            _lastUpdate = ClockHelper.GetNow(ClockHelper.NowSource)
                        End If

                    ElseIf Level = 6 Then
                        Dim currentTime As Date = ClockHelper.GetNow(ClockHelper.NowSource)
                        Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, _lastUpdate, TimeMath.SubtractTarget)
                        ' Stage 6 is a plain timed wait, needing an elapsed total above 350 since
                        ' stage 5 ended.
                        Dim ready As Boolean = TimeSpanMath.Total(elapsed, TimeSpanMath.TotalTarget) > 350.0
                        If ready Then
                            Level = 7
                            ' Sets a negative value of −0.8, cleans up HeldEntity and resets the
                            ' context Data before stage 7 starts. Stage 7 is also where the facing
                            ' step stops running.
                            EntityAnimator.SetValue(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), -0.8, EntityAnimator.Target)
                            EntityCleanup.Run(HeldEntity, EntityCleanup.Target)
                            PedReset.Apply(CType(Context, PedContext).Data, True, True, False, False, False, PedReset.Target)
                            _lastUpdate = ClockHelper.GetNow(ClockHelper.NowSource)
                        End If

                    ElseIf Level = 7 Then
                        ' Stage 7 checks the same 0.326… threshold as stage 4 but uses the TargetB
                        ' variant of the check.
                        Dim finished As Boolean = Not EntityCheck.Check(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.326047511577606, EntityCheck.TargetB)
                        If finished Then
                            Level = 8
                            SpeechHelper.Stop(CType(HeldEntity, GTA.Ped), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(96744, TextTable.Source), 1.0, SpeechHelper.Target)
                            BlipApi.Show(BlipFactory.Create(HashBuilder.Create(HashBuilder.Factory), TextTable.GetText(96522, TextTable.Source), BlipFactory.Target), CType(HeldEntity, GTA.Entity), False, 1.0, 150.0, False, False, 0.0, BlipApi.Target)
                            EffectSpawner2.Spawn(CType(HeldEntity, GTA.Entity), 57005, TextTable.GetText(54614, TextTable.Source), TextTable.GetText(20754, TextTable.Source), New Vector3(0.05F, 0.05F, 0.0F), New Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.Target)
                            EffectSpawner2.Spawn(CType(HeldEntity, GTA.Entity), 57005, TextTable.GetText(54614, TextTable.Source), TextTable.GetText(20754, TextTable.Source), New Vector3(0.05F, 0.05F, 0.0F), New Vector3(-90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.Target)
                            ' The damage amount is FlapSpeed passed through MathUtil2.Transform,
                            ' then truncated toward zero by Fix before CInt. For example, 7.9
                            ' becomes 7 and −2.5 becomes −2.
                            PedDamage.Apply(Context, CType(HeldEntity, GTA.Ped), CInt(Fix(MathUtil2.Transform(CType(CType(Context, PedContext).Config, PedSettings).FlapSpeed, MathUtil2.Target))), Nothing, True, -1.0, PedDamage.Target)
                            ' The hand-over branch runs only when the ActionCheck on HeldEntity
                            ' fails. Otherwise both alert holders are updated with False.
                            Dim canHandOver As Boolean = Not ActionCheck.Check(HeldEntity, ActionCheck.Target)
                            If canHandOver Then
                                ' The entity's handle key is recorded in _collectedIds before the
                                ' timed effect is scheduled. This happens even if the hand-over
                                ' below is skipped because a prop is missing.
                                _collectedIds.Add(EntityKeys.GetKey(HeldEntity, EntityKeys.Handle))
                                ' The spawned effect is scheduled on HeldEntity with a 5000
                                ' duration value.
                                EntityTimer.Schedule(EffectSpawner.Spawn(CType(HeldEntity, GTA.Entity), 24817, TextTable.GetText(96586, TextTable.Source), TextTable.GetText(12640, TextTable.Source), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0, 1.0, -1, Nothing, -1.0, -1.0, True, EffectSpawner.Target), CType(HeldEntity, GTA.Entity), 5000, -1.0, -1.0, True, EntityTimer.Target)
                                ' The hand-over needs both the pending target's entity and
                                ' _entity's prop to exist, because the prop is detached from one
                                ' and attached to the other.
                                Dim bothExist As Boolean = EntityChecker.Exists(CType(CType(_pendingTarget, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecker.Target) AndAlso EntityChecker.Exists(CType(CType(_entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecker.Target)
                                If bothExist Then
                                    EntityDetacher.Apply(CType(_pendingTarget, Game.Animation.EntityHolder).HeldEntity, CType(CType(_entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), 0, EntityDetacher.Target)
                                    ' Reattaches the prop to the target's right hand with the same
                                    ' offset and rotation as stage 3.
                                    EntityLinker.Attach(CType(CType(_entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), CType(_targetEntity, GTA.Entity), 0, Global.BoneIndex.GetIndex(_targetEntity, GTA.Bone.SKEL_R_Hand, Global.BoneIndex.Target), New Vector3(0.122F, -0.005F, -0.022F), New Vector3(235.7F, 169.0F, -23.8F), False, False, False, True, True, False, EntityLinker.Target)
                                    AnimationControl.SetState(CType(_entity, Game.Animation.EntityHolder).HeldEntity, False, AnimationControl.Target)
                                    HotkeyBinder.Bind(CType(_entity, Game.Animation.EntityHolder).HeldEntity, 0, HotkeyBinder.Target)
                                    ' The pending target's entity is given AnimationControl state
                                    ' True only when its ObjectChecks test fails.
                                    If Not ObjectChecks.Check(CType(_pendingTarget, Game.Animation.EntityHolder).HeldEntity, ObjectChecks.Target) Then
                                        AnimationControl.SetState(CType(_pendingTarget, Game.Animation.EntityHolder).HeldEntity, True, AnimationControl.Target)
                                    End If
                                    ObjectChecks.Check(_targetEntity, ObjectChecks.Target)
                                    ' Stores the prop as _pendingTask and sets _level (a separate
                                    ' field from Level) to 1. _fallStart and _deadline are both
                                    ' stamped from two successive clock reads.
                                    _pendingTask = CType(CType(_entity, Game.Animation.EntityHolder).HeldEntity, GTA.Prop)
                                    _level = 1
                                    _fallStart = ClockHelper.GetNow(ClockHelper.NowSource)
                                    _deadline = ClockHelper.GetNow(ClockHelper.NowSource)
                                End If
                            Else
                                AlertSystem.Update(_pendingTarget, False, AlertSystem.Target)
                                AlertSystem.Update(_entity, False, AlertSystem.Target)
                            End If
                            ' Runs on both branches, so HeldEntity is handled here whether or not
                            ' the hand-over happened.
                            If Not ObjectChecks.Check(HeldEntity, ObjectChecks.Target) Then
                                AnimationControl.SetState(HeldEntity, True, AnimationControl.Target)
                            End If
                            ' Puts HeldEntity into a try-to-stand ragdoll with 1000 for both
                            ' timing arguments. It is then pushed with the SourceB vector scaled
                            ' by 5.0.
                            PedRagdoll.Start(CType(HeldEntity, GTA.Ped), 1000, 1000, Game.Animation.TRagdollType.try_toStand, True, True, False, PedRagdoll.Target)
                            EntityActions.Apply(HeldEntity, FloatMath.Multiply(VectorFactory.Create(VectorFactory.SourceB), 5.0F, FloatMath.Target), EntityActions.TargetB)
                            _lastUpdate = ClockHelper.GetNow(ClockHelper.NowSource)
                        End If

                    ElseIf Level = 8 Then
                        ' Stage 8 ends at a lower threshold, 0.1518…, also using the TargetB
                        ' variant.
                        Dim finished As Boolean = Not EntityCheck.Check(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), 0.151821682602167, EntityCheck.TargetB)
                        If finished Then
                            Level = 9
                            ' Sets −0.2 and stamps _lastUpdate for stage 9's timed wait.
                            EntityAnimator.SetValue(CType(_targetEntity, GTA.Entity), TextTable.GetText(13486, TextTable.Source), TextTable.GetText(52344, TextTable.Source), -0.2, EntityAnimator.Target)
                            _lastUpdate = ClockHelper.GetNow(ClockHelper.NowSource)
                        End If

                    ElseIf Level = 9 Then
                        ' The Short limit of 200 is widened to compare with the elapsed total, so
                        ' stage 9 waits for a total above 200.
                        Dim limit As Short = 200
                        Dim currentTime As Date = ClockHelper.GetNow(ClockHelper.NowSource)
                        Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, _lastUpdate, TimeMath.SubtractTarget)
                        Dim ready As Boolean = TimeSpanMath.Total(elapsed, TimeSpanMath.TotalTarget) > limit
                        If ready Then
                            ' Success requires both props to exist and the EntityFilter check of
                            ' the prop against the target to pass. If either prop is missing, the
                            ' check does not run and the result is false.
                            Dim handedOver As Boolean = EntityChecker.Exists(CType(CType(_pendingTarget, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecker.Target) AndAlso EntityChecker.Exists(CType(CType(_entity, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecker.Target) AndAlso EntityFilter.Check(CType(_entity, Game.Animation.EntityHolder).HeldEntity, CType(_targetEntity, GTA.Entity), EntityFilter.Target)
                            If handedOver Then
                                ' Finish gets False on success and True otherwise. Either way,
                                ' this is the only exit from stage 9.
                                Dispatcher.Finish(Me, False, Dispatcher.Target)
                            Else
                                Dispatcher.Finish(Me, True, Dispatcher.Target)
                            End If
                        End If
                    End If
                End Sub

            End Class

        End Class

    End Class
End Namespace
