' Runs a staged knockdown for the held ped and a separate grab sequence, plus the start of a cover
' task, as per-frame state machines nested in the script's ped context. AimTask.UpdateKnockdown
' moves the inherited Level from 4 to 7. Each step waits on an animation check on _targetEntity or
' on time elapsed since _lastChangeTime. UpdateGrab steps its own _phase counter for the animation
' on HeldEntity. Halt sets both counters back to 0 and stops the target's animations.
' CoverTask.Restart moves a cover task from Level 0 to 1 for a target that passes the entity
' check.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Public Class AimTask
                Inherits StateBase

                ' Must be called each frame
                Friend Sub UpdateKnockdown()
                    Dim flags As Game.Animation.animFlags
                    Dim currentTime As Date
                    Dim elapsed As TimeSpan

                    ' Any level below 7, including 0 after Halt, repeats these three calls every
                    ' frame, so the grab flag on the controller's actor is set again each frame
                    ' until Level reaches 7.
                    If Level < 7 Then
                        DirectCast(DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Actor, Grabbing.GrabController.GrabAnimator).IsGrabActive = True
                        Holder27.lsf(Me, Holder27.Holder27Slot06)
                        PedQuery.jpn(HeldEntity, PedQuery.jov)
                    End If

                    ' Level 4 keeps the target's animation playing until the check on that
                    ' animation passes, then waits until it may move on to level 5.
                    If Level = 4 Then
                        If Not EntityCheck.iyd(DirectCast(_targetEntity, GTA.Entity), HashLookup.iaj(15128, HashLookup.iag), HashLookup.iaj(97042, HashLookup.iag), 1.0, EntityCheck.iyb) Then
                            flags = Game.Animation.animFlags.unk2_air
                            If DirectCast(Context, PedContext).IsActive2 Then
                                ' With IsActive2 set, the raw flag value 48 replaces unk2_air.
                                flags = CType(48, Game.Animation.animFlags)
                            End If
                            ' The blend value scales with the context, so a BlendSpeed of 2 gives
                            ' 8.0.
                            PedAnimator.iyf(DirectCast(_targetEntity, GTA.Ped), HashLookup.iaj(15128, HashLookup.iag), HashLookup.iaj(97042, HashLookup.iag), 4.0 * DirectCast(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.264384898543358, True, "", -8.0, -1, False, PedAnimator.iye)
                        Else
                            ' Once the check passes, this call runs every frame at 0.1 times
                            ' BlendTarget while the level waits to finish.
                            EntityAnimator.iyn(DirectCast(_targetEntity, GTA.Entity), HashLookup.iaj(15128, HashLookup.iag), HashLookup.iaj(97042, HashLookup.iag), 0.1 * DirectCast(Context, PedContext).BlendTarget, EntityAnimator.iyk)

                            Dim finished As Boolean
                            ' OrElse means llq is only called when IsActive2 is set; without
                            ' IsActive2 the level ends at once.
                            If Not DirectCast(Context, PedContext).IsActive2 OrElse Holder04.llq(Context, Holder04.Holder04Slot13) Then
                                finished = True
                            Else
                                currentTime = Clock.iat(Clock.ias)
                                elapsed = TimeMath.iav(currentTime, _lastChangeTime, TimeMath.iau)
                                ' With IsActive2 set and llq false, the level holds until iay
                                ' reports more than 300 since _lastChangeTime.
                                finished = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 300.0
                            End If

                            If finished Then
                                Level = 5
                                EntityAnimator.iyn(DirectCast(_targetEntity, GTA.Entity), HashLookup.iaj(15128, HashLookup.iag), HashLookup.iaj(97042, HashLookup.iag), 0.1 * DirectCast(Context, PedContext).BlendTarget, EntityAnimator.iyk)
                                ControllerSetup.kgo(DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Actor, ControllerSetup.kgc)
                                ' The timestamp is reset so that level 5's 400 threshold counts
                                ' from this change, not from an earlier one.
                                _lastChangeTime = Clock.iat(Clock.ias)
                            End If
                        End If

                    ElseIf Level = 5 Then
                        If DirectCast(Context, PedContext).IsActive2 Then
                            ' The result of llq is ignored here, unlike in level 4, where it can
                            ' end the level.
                            Holder04.llq(Context, Holder04.Holder04Slot13)
                        End If
                        currentTime = Clock.iat(Clock.ias)
                        elapsed = TimeMath.iav(currentTime, _lastChangeTime, TimeMath.iau)
                        ' Level 5 takes more than 400 since level 4 ended, then switches the rate
                        ' to 1.3 times BlendTarget, 13 times level 4's 0.1.
                        If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 400.0 Then
                            Level = 6
                            EntityAnimator.iyn(DirectCast(_targetEntity, GTA.Entity), HashLookup.iaj(15128, HashLookup.iag), HashLookup.iaj(97042, HashLookup.iag), 1.3 * DirectCast(Context, PedContext).BlendTarget, EntityAnimator.iyk)
                        End If

                    ElseIf Level = 6 Then
                        If DirectCast(Context, PedContext).IsActive2 Then
                            Holder04.llq(Context, Holder04.Holder04Slot14)
                        End If
                        ' Level 6 waits while the check at 0.364384898543358 holds. The first
                        ' frame it fails, the release steps below run once, because Level becomes
                        ' 7.
                        If Not EntityCheck.iyd(DirectCast(_targetEntity, GTA.Entity), HashLookup.iaj(15128, HashLookup.iag), HashLookup.iaj(97042, HashLookup.iag), 0.364384898543358, EntityCheck.iyb) Then
                            Level = 7
                            EntityAnimator.iyn(DirectCast(_targetEntity, GTA.Entity), HashLookup.iaj(15128, HashLookup.iag), HashLookup.iaj(97042, HashLookup.iag), 0.85 * DirectCast(Context, PedContext).BlendTarget, EntityAnimator.iyk)
                            EntityCleanup.jjg(HeldEntity, EntityCleanup.jjc)
                            ' The ragdoll is given 1000 and 1000 and the raw type value -666,
                            ' passed through unchanged.
                            PedRagdoll.jge(DirectCast(HeldEntity, GTA.Ped), 1000, 1000, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.jgd)
                            ' Fix truncates the igt result toward zero before CInt, so 12.7
                            ' becomes 12 rather than the 13 that CInt alone would give.
                            PedDamage.kmy(Context, DirectCast(HeldEntity, GTA.Ped), CInt(Fix(MathUtil2.igt(DirectCast(DirectCast(Context, PedContext).Config, PedSettings).FlapAmplitude, MathUtil2.ign))), Nothing, True, -1.0, PedDamage.kmw)
                            PedTasks2.knu(DirectCast(HeldEntity, GTA.Ped), PedTasks2.knm)
                            BlipApi.ihc(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), HashLookup.iaj(97086, HashLookup.iag), BlipFactory.ieh), HeldEntity, False, 1.0, 150.0, False, False, 0.0, BlipApi.ihb)
                            ' Two effects are spawned at the same bone and offset, with X
                            ' rotations of +90 and -90, mirrored.
                            EffectSpawner2.kip(DirectCast(_targetEntity, GTA.Entity), 57005, HashLookup.iaj(54614, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), New GTA.Math.Vector3(0.05F, 0.05F, 0.0F), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.kio)
                            EffectSpawner2.kip(DirectCast(_targetEntity, GTA.Entity), 57005, HashLookup.iaj(54614, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), New GTA.Math.Vector3(0.05F, 0.05F, 0.0F), New GTA.Math.Vector3(-90.0F, 0.0F, 0.0F), 1.0, 1.0, EffectSpawner2.kio)

                            ' HeldPed is only created when this ActionCheck fails. If its Attachee
                            ' then fails the entity check, it is released through slot 05 and
                            ' cleared, so level 7 starts with either Nothing or a HeldPed whose
                            ' attachee passed the check.
                            If Not ActionCheck.jev(HeldEntity, ActionCheck.jee) Then
                                HeldPed = Holder28.lsh(PedBehaviorScript.CachedModelRef, DirectCast(HeldEntity, GTA.Ped), True, Holder28.Holder28Slot01)
                                If HeldPed IsNot Nothing AndAlso Not EntityChecks.iio(DirectCast(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, GTA.Entity), EntityChecks.iie) Then
                                    Holder27.lsf(HeldPed, Holder27.Holder27Slot05)
                                    HeldPed = Nothing
                                End If
                            End If

                            ' The second task call, the state reset on Data and a second cleanup
                            ' of HeldEntity come after the ragdoll, damage and effects calls.
                            PedTasks2.knu(DirectCast(HeldEntity, GTA.Ped), PedTasks2.kns)
                            StateReset.kft(DirectCast(Context, PedContext).Data, True, True, True, False, False, StateReset.kfs)
                            EntityCleanup.jjg(HeldEntity, EntityCleanup.jjc)
                            ' This stamp marks the move to level 7; level 7 itself reads only the
                            ' animation check, not the time.
                            _lastChangeTime = Clock.iat(Clock.ias)
                        End If

                    ElseIf Level = 7 Then
                        If DirectCast(Context, PedContext).IsActive2 Then
                            Holder04.llq(Context, Holder04.Holder04Slot14)
                        End If
                        ' The attachee is checked again each frame before it is linked, because
                        ' the ped can change after level 6 created it.
                        If HeldPed IsNot Nothing AndAlso EntityChecks.iio(DirectCast(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, GTA.Entity), EntityChecks.iie) Then
                            ' The attachee is re-linked to the target's right-hand bone each
                            ' frame, with a fixed offset of 0.19, 0, 0.04 and a rotation of 0, 90,
                            ' -23.
                            EntityLinker.kir(DirectCast(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, GTA.Entity), DirectCast(_targetEntity, GTA.Entity), 0, BoneIndexer.kal(_targetEntity, GTA.Bone.SKEL_R_Hand, BoneIndexer.kak), New GTA.Math.Vector3(0.19F, 0.0F, 0.04F), New GTA.Math.Vector3(0.0F, 90.0F, -23.0F), False, False, False, True, True, False, EntityLinker.kiq)
                        End If
                        ' Once the check at 0.574384898543358 fails, this task is passed to
                        ' Dispatcher.ldj. Level stays 7 here, so this call repeats on later frames
                        ' while the check keeps failing.
                        If Not EntityCheck.iyd(DirectCast(_targetEntity, GTA.Entity), HashLookup.iaj(15128, HashLookup.iag), HashLookup.iaj(97042, HashLookup.iag), 0.574384898543358, EntityCheck.iyb) Then
                            Dispatcher.ldj(Me, False, Dispatcher.ldh)
                        End If
                    End If
                End Sub

                ' Must be called each frame
                Friend Sub UpdateGrab()
                    ' ActionCheck is evaluated only when HeldEntity passes the iie check;
                    ' otherwise the grab is skipped this frame.
                    Dim canGrab As Boolean
                    If EntityChecks.iio(HeldEntity, EntityChecks.iie) Then
                        canGrab = ActionCheck.jev(HeldEntity, ActionCheck.jee)
                    Else
                        canGrab = False
                    End If
                    If Not canGrab Then
                        Return
                    End If

                    ' A second gate is applied to the context's Data object; failing either gate
                    ' leaves _phase unchanged.
                    If Not ActionCheck.jev(DirectCast(Context, PedContext).Data, ActionCheck.jeu) Then
                        Return
                    End If

                    ' The first frame that passes both gates moves _phase from 0 to 1. Halt puts
                    ' it back to 0, so the next grab starts over.
                    If _phase = 0 Then
                        _phase = 1
                    End If

                    ' While HeldEntity matches the iim check, no phase branch runs, although the 0
                    ' to 1 step above has already happened.
                    If EntityChecks.iio(HeldEntity, EntityChecks.iim) Then
                        Return
                    End If

                    If _phase = 1 Then
                        ' The ragdoll data is built once and reused. Halt does not clear it, so
                        ' later grabs and Halt's blend-out use the same object.
                        If _ragdollData Is Nothing Then
                            _ragdollData = New Game.Animation.RagdollData(DirectCast(HeldEntity, GTA.Ped), HashLookup.iaj(97134, HashLookup.iag), HashLookup.iaj(97198, HashLookup.iag), Game.Animation.animFlags.unk2_air, 1.0, 0.308, "", 0.447, 0.0005)
                        End If
                        Visibility.jga(_ragdollData, DirectCast(HeldEntity, GTA.Ped), Visibility.jfz)
                        ' The held entity is attached only on frames where lsj returns true. Its
                        ' offset is the target's left-hand bone position plus a fixed vector.
                        If Holder29.lsj(_ragdollData, DirectCast(HeldEntity, GTA.Ped), 1.0, Holder29.Holder29Slot01) Then
                            EntityLinker.kir(HeldEntity, DirectCast(_targetEntity, GTA.Entity), 0, 0, VectorOps.isl(BoneOps.isi(_targetEntity, BoneReader.jmi(_targetEntity, GTA.Bone.SKEL_L_Hand, BoneReader.jmh), BoneOps.ish), New GTA.Math.Vector3(-0.36F, 0.03999F, -0.13F), VectorOps.isj), New GTA.Math.Vector3(131.0F, 134.0F, 44.0F), False, False, False, True, True, False, EntityLinker.kiq)
                        End If

                    ElseIf _phase = 2 Then
                        ' Phase 2 lasts exactly one frame: it moves to 3 before handing
                        ' _ragdollData to the dispatcher, so the dispatch is not repeated.
                        _phase = 3
                        Dispatcher.ldj(_ragdollData, False, Dispatcher.ldi)

                    ElseIf _phase = 3 Then
                        ' Phase 3 keeps the held ped's animation playing at 8.0 until the check
                        ' passes, then moves to phase 4 at rate 2.0.
                        If Not EntityCheck.iyd(HeldEntity, HashLookup.iaj(15186, HashLookup.iag), HashLookup.iaj(96802, HashLookup.iag), 1.0, EntityCheck.iyb) Then
                            PedAnimator.iyf(DirectCast(HeldEntity, GTA.Ped), HashLookup.iaj(15186, HashLookup.iag), HashLookup.iaj(96802, HashLookup.iag), 8.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.262060344219208, True, "", -8.0, -1, False, PedAnimator.iye)
                        Else
                            _phase = 4
                            EntityAnimator.iyn(HeldEntity, HashLookup.iaj(15186, HashLookup.iag), HashLookup.iaj(96802, HashLookup.iag), 2.0, EntityAnimator.iyk)
                        End If

                    ElseIf _phase = 4 Then
                        ' When the check at 0.330060482025146 fails, the phase becomes 101. No
                        ' branch handles 101, so the phase stays there until Halt.
                        If Not EntityCheck.iyd(HeldEntity, HashLookup.iaj(15186, HashLookup.iag), HashLookup.iaj(96802, HashLookup.iag), 0.330060482025146, EntityCheck.iyb) Then
                            _phase = 101
                            EntityAnimator.iyn(HeldEntity, HashLookup.iaj(15186, HashLookup.iag), HashLookup.iaj(96802, HashLookup.iag), 0.330060482025146, EntityAnimator.iyl)
                        End If
                    End If
                End Sub

                Public Overrides Sub Halt(ByVal releaseHeld As Boolean)
                    ' Halt only acts on a running task; at Level 0 it returns without touching
                    ' _phase or any animation.
                    If Level > 0 Then
                        Level = 0
                        _phase = 0
                        Holder12.lqh(Context, Holder12.Holder12Slot07)
                        Holder27.lsf(Context, Holder27.Holder27Slot01)

                        ' All eight animation pairs are stopped on the target at 1.5, whichever of
                        ' them is actually playing.
                        AnimationPlayer.izt(DirectCast(_targetEntity, GTA.Ped), HashLookup.iaj(15128, HashLookup.iag), HashLookup.iaj(97042, HashLookup.iag), 1.5, AnimationPlayer.izs)
                        AnimationPlayer.izt(DirectCast(_targetEntity, GTA.Ped), HashLookup.iaj(14694, HashLookup.iag), HashLookup.iaj(96300, HashLookup.iag), 1.5, AnimationPlayer.izs)
                        AnimationPlayer.izt(DirectCast(_targetEntity, GTA.Ped), HashLookup.iaj(14074, HashLookup.iag), HashLookup.iaj(96444, HashLookup.iag), 1.5, AnimationPlayer.izs)
                        AnimationPlayer.izt(DirectCast(_targetEntity, GTA.Ped), HashLookup.iaj(14764, HashLookup.iag), HashLookup.iaj(50920, HashLookup.iag), 1.5, AnimationPlayer.izs)
                        AnimationPlayer.izt(DirectCast(_targetEntity, GTA.Ped), HashLookup.iaj(96346, HashLookup.iag), HashLookup.iaj(96406, HashLookup.iag), 1.5, AnimationPlayer.izs)
                        AnimationPlayer.izt(DirectCast(_targetEntity, GTA.Ped), HashLookup.iaj(15038, HashLookup.iag), HashLookup.iaj(96914, HashLookup.iag), 1.5, AnimationPlayer.izs)
                        AnimationPlayer.izt(DirectCast(_targetEntity, GTA.Ped), HashLookup.iaj(14934, HashLookup.iag), HashLookup.iaj(96858, HashLookup.iag), 1.5, AnimationPlayer.izs)
                        AnimationPlayer.izt(DirectCast(_targetEntity, GTA.Ped), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 1.5, AnimationPlayer.izs)

                        ' HeldPed is released only when the caller asks; otherwise the reference
                        ' is kept after the reset.
                        If releaseHeld AndAlso HeldPed IsNot Nothing Then
                            Holder27.lsf(HeldPed, Holder27.Holder27Slot05)
                            HeldPed = Nothing
                        End If

                        ' Cleanup of HeldEntity runs whether or not releaseHeld is set, as long as
                        ' the entity passes the iie check.
                        If EntityChecks.iio(HeldEntity, EntityChecks.iie) Then
                            EntityCleanup.jjg(HeldEntity, EntityCleanup.jjc)
                            If EntityChecks.iio(HeldEntity, EntityChecks.iig) Then
                                AnimationPlayer.izt(DirectCast(HeldEntity, GTA.Ped), HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(96744, HashLookup.iag), 1.0, AnimationPlayer.izs)
                                ' The ragdoll blend-out needs the data built in grab phase 1. If
                                ' phase 1 never ran, only the animation stop above applies.
                                If _ragdollData IsNot Nothing Then
                                    RagdollBlender.kzr(_ragdollData, DirectCast(HeldEntity, GTA.Ped), 2.0, RagdollBlender.kzp)
                                End If
                            End If
                        End If
                    End If
                End Sub

                Friend Shared Function HasNoActiveState() As Boolean
                    Return ActiveState Is Nothing
                End Function

                ''' <summary>
                ''' DirectCast returns Nothing when ActiveState is Nothing and throws
                ''' InvalidCastException if it holds an object that is not an AimTask.
                ''' </summary>
                Friend Shared Function GetActiveState() As AimTask
                    Return DirectCast(ActiveState, AimTask)
                End Function
            End Class

            Partial Friend Class CoverTask
                Inherits StateBase

                ''' <summary>
                ''' Set in Restart to the clock time at which the task started.
                ''' </summary>
                Private _lastUpdate As Date
                Private _ownerPed As Object
                Private _aimPoint As GTA.Math.Vector3
                Private _cooldownStart As Date
                Private _lastPosition As GTA.Math.Vector3
                ''' <summary>
                ''' Shared, so it holds a single value across all CoverTask instances.
                ''' </summary>
                Friend Shared ActiveTarget As Object

                Public Sub New(ByVal owner As PedContext, Optional ByVal initialLevel As Integer = -1)
                    MyBase.New(owner, initialLevel)
                    Diagnostics2.iad(Diagnostics2.hzj)
                    Diagnostics2.iad(Diagnostics2.hzk)

                    ' Assigning Nothing to a Vector3 structure gives its default value, with all
                    ' components zero.
                    _lastPosition = Nothing
                    _aimPoint = Nothing
                End Sub

                Public Overrides Sub Restart(ByVal target As GTA.Entity, Optional ByVal position As GTA.Math.Vector3 = Nothing)
                    Dim canStart As Boolean
                    ' Restart only works from Level 0 and with a target that passes the iie check;
                    ' otherwise the call changes nothing.
                    If Level = 0 Then
                        canStart = EntityChecks.iio(target, EntityChecks.iie)
                    Else
                        canStart = False
                    End If

                    If canStart Then
                        Level = 1
                        IsFleeing = False
                        IsInterrupted = False
                        HeldEntity = target
                        ' Nothing resets Offset to its default value.
                        Offset = Nothing
                        ' The aim point comes from lrf on this task and the owner ped's position,
                        ' combined by isl and passed through iyt. It is computed once here, at the
                        ' start.
                        _aimPoint = VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), EntityPosition.iib(_ownerPed, EntityPosition.iht), VectorOps.isk), VectorMath.iyo)
                        _lastUpdate = Clock.iat(Clock.ias)
                    End If
                End Sub

                ''' <summary>
                ''' Returns True for any positive Level, so it stays True from a successful Restart
                ''' until Level returns to 0.
                ''' </summary>
                Public Function IsEngaged() As Boolean
                    Return Level > 0
                End Function
            End Class
        End Class
    End Class
End Namespace
