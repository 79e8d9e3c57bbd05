' Runs a staged knockdown for a combat state, moving Level from 1 through 6 one step at a time as
' timers run out or a keyed animation on the victim stops playing. Level 0 means idle.
' UpdateTarget does the stage work, and Halt resets it. _hitTime is the shared stage clock: it is
' restarted at most transitions and read by every timed check. The file also declares a two-slot
' queue entry, three enums, and the field layout of AttackState.
Option Strict Off

Namespace App
Partial Public Class PedBehaviorScript
    Inherits GTA.Script

    Partial Friend Class PedContext

        Partial Friend Class CombatState
            Inherits StateBase

            ''' <summary>
            ''' Each call advances at most one stage. Calling Holder30 with True cuts the sequence
            ''' short on failed checks or timeouts; stage 6 is the only place it is called with
            ''' False.
            ''' </summary>
            Public Overrides Sub UpdateTarget()
                Holder12.Invoke(Me, Holder12.Holder12Slot18)
                ' The victim is re-read from the context's Target on every call, so a target
                ' change mid-sequence switches which ped the remaining stages animate and push.
                _knockdownVictim = CType(Context, PedContext).Target
                ' Either check failing ends the state before any Level logic runs, even when Level
                ' is 0.
                If PedQuery.Check(_knockdownVictim, PedQuery.CheckSlot) OrElse Not ActionCheck.Check(_knockdownVictim, ActionCheck.CheckSlot) Then
                    Holder30.Invoke(Me, True, Holder30.Holder30Slot13)
                    Return
                End If

                ' The Level > 1 block runs before the per-level dispatch. When stage 1 moves to 2,
                ' the positioning below first runs on the following call.
                If Level > 0 Then
                    If Level > 1 Then
                        ' _hitTime restarts on stage changes, so this 2000 ms limit applies per
                        ' stage rather than to the whole sequence. A stalled stage ends the state.
                        If TimeSpanMath.TotalMilliseconds(TimeMath.Subtract(Clock.GetNow(Clock.GetNowSlot), _hitTime, TimeMath.SubtractSlot), TimeSpanMath.TotalMillisecondsSlot) > 2000.0 Then
                            Holder30.Invoke(Me, True, Holder30.Holder30Slot13)
                            Return
                        End If
                        If Not IsFleeing Then
                            ' The direction is the Holder24 point minus the victim position,
                            ' normalized. For example, a difference of (3,4,0) becomes
                            ' (0.6,0.8,0).
                            PedEffects.Apply(Context, VectorMath.Normalize(VectorOps.Subtract(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), EntityPosition.GetPosition(_knockdownVictim, EntityPosition.GetPositionSlot), VectorOps.SubtractSlot), VectorMath.NormalizeSlot), False, 10.0, PedEffects.ApplySlot)
                        ElseIf Not IsInterrupted Then
                            ' While fleeing and not interrupted, the victim is attached instead.
                            ' The normalized direction passes through NativeLerp with 0.0 and is
                            ' then raised 25 on Z.
                            Dim pushTarget As GTA.Math.Vector3 = NativeLerp.Apply(VectorMath.Normalize(VectorOps.Subtract(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), EntityPosition.GetPosition(_knockdownVictim, EntityPosition.GetPositionSlot), VectorOps.SubtractSlot), VectorMath.NormalizeSlot), 0.0, NativeLerp.ApplySlot)
                            pushTarget.Z += 25.0F
                            AttachUtil.Attach(CType(_knockdownVictim, GTA.Entity), pushTarget, 2, True, AttachUtil.AttachSlot)
                        End If
                        If Level < 5 Then
                            ' Before stage 5, the unnormalized difference times 10 is applied, so
                            ' the push grows with distance: (1,0,0) gives (10,0,0), and (2,0,0)
                            ' gives (20,0,0).
                            EntityActions.Apply(_knockdownVictim, FloatMath.Multiply(VectorOps.Subtract(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), EntityPosition.GetPosition(_knockdownVictim, EntityPosition.GetPositionSlot), VectorOps.SubtractSlot), 10.0F, FloatMath.MultiplySlot), EntityActions.ApplySlot)
                        End If
                        ' Both flags are set again on every call from stage 2 onward.
                        CType(Context, PedContext).IsBlended = True
                        CType(Context, PedContext).IsCalm = True
                    End If

                    If Level = 1 Then
                        ' Stage 1 keeps calling Holder19 while the visibility check within 2.0
                        ' fails and the entity check passes. It ends the state if Holder19 returns
                        ' False, and moves to stage 2 once either condition changes.
                        If Not NativeVisibility.Check(Context, CType(HeldEntity, GTA.Entity), 2.0, NativeVisibility.CheckSlot) AndAlso EntityChecks.Check(CType(HeldEntity, GTA.Entity), EntityChecks.CheckSlot) Then
                            If Not Holder19.Invoke(Context, Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), CType(HeldEntity, GTA.Entity), 80, 1.0, True, Holder19.Holder19Slot01) Then
                                Holder30.Invoke(Me, True, Holder30.Holder30Slot13)
                            End If
                        Else
                            Level = 2
                            ' Offset is the bone offset scaled by 1.15, so (0,1,0) becomes
                            ' (0,1.15,0).
                            Offset = FloatMath.Multiply(BoneOps.Offset(HeldEntity, EntityPosition.GetPosition(_knockdownVictim, EntityPosition.GetPositionSlot), BoneOps.OffsetSlot), 1.15F, FloatMath.MultiplySlot)
                            Holder12.Invoke(Context, Holder12.Holder12Slot07)
                            _hitTime = Clock.GetNow(Clock.GetNowSlot)
                        End If
                    ElseIf Level = 2 Then
                        ' On the first stage-2 call the animation is started; on later calls, once
                        ' it reports playing, the else branch slows it and tests for stage 3.
                        If Not EntityCheck.IsPlaying(CType(_knockdownVictim, GTA.Entity), HashLookup.Lookup(14876, HashLookup.LookupSlot), HashLookup.Lookup(48226, HashLookup.LookupSlot), 1.0, EntityCheck.IsPlayingSlot) Then
                            ' When IsActive2 is set, unk2_air is replaced rather than combined
                            ' with upperBody and allowPlayerControl.
                            Dim flags As Game.Animation.animFlags = Game.Animation.animFlags.unk2_air
                            If CType(Context, PedContext).IsActive2 Then
                                flags = Game.Animation.animFlags.upperBody Or Game.Animation.animFlags.allowPlayerControl
                            End If
                            If Not IsFleeing Then
                                ' Fleeing doubles the blend factor, from 4 to 8 times BlendSpeed,
                                ' and starts at the same point value that stage 4 later checks.
                                PedAnimator.Play(CType(_knockdownVictim, GTA.Ped), HashLookup.Lookup(14876, HashLookup.LookupSlot), HashLookup.Lookup(48226, HashLookup.LookupSlot), 4.0 * CType(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.23302997648716, True, "", -8.0, -1, False, PedAnimator.PlaySlot)
                            Else
                                PedAnimator.Play(CType(_knockdownVictim, GTA.Ped), HashLookup.Lookup(14876, HashLookup.LookupSlot), HashLookup.Lookup(48226, HashLookup.LookupSlot), 8.0 * CType(Context, PedContext).BlendSpeed, flags, False, 1.0, 0.34802997648716, True, "", -8.0, -1, False, PedAnimator.PlaySlot)
                            End If
                        Else
                            EntityAnimator.SetSpeed(CType(_knockdownVictim, GTA.Entity), HashLookup.Lookup(14876, HashLookup.LookupSlot), HashLookup.Lookup(48226, HashLookup.LookupSlot), 0.1 * CType(Context, PedContext).BlendTarget, EntityAnimator.SetSpeedSlot)
                            ' OrElse skips the Holder04 call when IsActive2 is False. Any of the
                            ' three conditions moves to stage 3, the longest wait being 300 ms
                            ' after the stage clock started.
                            If Not CType(Context, PedContext).IsActive2 OrElse Holder04.Invoke(Context, Holder04.Holder04Slot14) OrElse TimeSpanMath.TotalMilliseconds(TimeMath.Subtract(Clock.GetNow(Clock.GetNowSlot), _hitTime, TimeMath.SubtractSlot), TimeSpanMath.TotalMillisecondsSlot) > 300.0 Then
                                Level = 3
                                EntityAnimator.SetSpeed(CType(_knockdownVictim, GTA.Entity), HashLookup.Lookup(14876, HashLookup.LookupSlot), HashLookup.Lookup(48226, HashLookup.LookupSlot), 0.1 * CType(Context, PedContext).BlendTarget, EntityAnimator.SetSpeedSlot)
                                _hitTime = Clock.GetNow(Clock.GetNowSlot)
                            End If
                        End If
                    ElseIf Level = 3 Then
                        If CType(Context, PedContext).IsActive2 Then
                            ' The result is discarded here; the call runs on each update while
                            ' IsActive2 holds, as it does in stages 4 to 6.
                            Holder04.Invoke(Context, Holder04.Holder04Slot14)
                        End If
                        ' The wait is 250 ms times Holder26's result, so a result of 2 means 500
                        ' ms. Fleeing skips the wait, and the animation then speeds up to 1.5
                        ' times BlendTarget.
                        If TimeSpanMath.TotalMilliseconds(TimeMath.Subtract(Clock.GetNow(Clock.GetNowSlot), _hitTime, TimeMath.SubtractSlot), TimeSpanMath.TotalMillisecondsSlot) > 250.0 * Holder26.Invoke(Context, Holder26.Holder26Slot01) OrElse IsFleeing Then
                            Level = 4
                            EntityAnimator.SetSpeed(CType(_knockdownVictim, GTA.Entity), HashLookup.Lookup(14876, HashLookup.LookupSlot), HashLookup.Lookup(48226, HashLookup.LookupSlot), 1.5 * CType(Context, PedContext).BlendTarget, EntityAnimator.SetSpeedSlot)
                        End If
                    ElseIf Level = 4 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.Invoke(Context, Holder04.Holder04Slot14)
                        End If
                        ' Stage 4 ends when the IsPlaying check at this point value returns False,
                        ' and the strike is dealt on that call.
                        If Not EntityCheck.IsPlaying(CType(_knockdownVictim, GTA.Entity), HashLookup.Lookup(14876, HashLookup.LookupSlot), HashLookup.Lookup(48226, HashLookup.LookupSlot), 0.34802997648716, EntityCheck.IsPlayingSlot) Then
                            Level = 5
                            ' The push direction is the victim's heading minus 60, with Z forced
                            ' to 0.1 afterwards.
                            Dim direction As GTA.Math.Vector3 = GeometryHelper.FromHeading(HeadingGetter.GetHeading(_knockdownVictim, HeadingGetter.GetHeadingSlot) - 60.0F, GeometryHelper.FromHeadingSlot)
                            direction.Z = 0.1F
                            Dim force As Double = 1.0
                            Dim legs As Integer = CType(CType(Context, PedContext).Config, PedSettings).LegsIndex
                            If IsFleeing Then
                                force = 3.0
                                ' Fleeing triples force and scales legs by 1.5 before
                                ' MathUtil2.Calc. For example, LegsIndex 3 passes 4.5, and Fix
                                ' then drops any fraction of the result toward zero.
                                legs = CInt(Fix(MathUtil2.Calc(legs * 1.5, MathUtil2.CalcSlot)))
                                IsLocked = False
                            End If
                            ' IsLocked was just cleared when fleeing, so a fleeing knockdown
                            ' always takes the hit branch (effect and strong sound).
                            If IsLocked Then
                                CType(Context, PedContext).PlayHitSound(TPunchHitSound.basic)
                            ElseIf IsFleeing Then
                                FollowTasks.Invoke(Context, CType(HeldEntity, GTA.Entity), True, FollowTasks.FollowSlot)
                            Else
                                CType(Context, PedContext).PlayHitSound(TPunchHitSound.medium)
                            End If
                            HotkeyBinder.Invoke(Me, 200, HotkeyBinder.InvokeSlot)
                            ' The strength passed is 12 times force: 12 normally and 36 when
                            ' fleeing.
                            Holder31.Invoke(Context, CType(HeldEntity, GTA.Entity), direction, 12.0 * force, legs, 1.0, 0.0, 1.0, Holder31.Holder31Slot01)
                            ' The value passed is 0.06 times ThrowDistance, so a ThrowDistance of
                            ' 50 gives 3.0, centred on the victim's current position.
                            AreaPush.Push(2, 0.06 * CType(CType(Context, PedContext).Config, PedSettings).ThrowDistance, EntityPosition.GetPosition(_knockdownVictim, EntityPosition.GetPositionSlot), 20.0, AreaPush.PushSlot)
                            ' Each timestamp takes its own clock read, so the two can differ
                            ' slightly.
                            _cooldownStart = Clock.GetNow(Clock.GetNowSlot)
                            _hitTime = Clock.GetNow(Clock.GetNowSlot)
                        End If
                    ElseIf Level = 5 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.Invoke(Context, Holder04.Holder04Slot14)
                        End If
                        ' Stage 5 waits for the check at a later point value, then slows the
                        ' animation to 0.25 times BlendTarget, halved when fleeing: a BlendTarget
                        ' of 2 gives 0.5, or 0.25 when fleeing.
                        If Not EntityCheck.IsPlaying(CType(_knockdownVictim, GTA.Entity), HashLookup.Lookup(14876, HashLookup.LookupSlot), HashLookup.Lookup(48226, HashLookup.LookupSlot), 0.41802997648716, EntityCheck.IsPlayingSlot) Then
                            Level = 6
                            Dim speedScale As Double = 1.0
                            If IsFleeing Then
                                speedScale = 0.5
                            End If
                            EntityAnimator.SetSpeed(CType(_knockdownVictim, GTA.Entity), HashLookup.Lookup(14876, HashLookup.LookupSlot), HashLookup.Lookup(48226, HashLookup.LookupSlot), 0.25 * CType(Context, PedContext).BlendTarget * speedScale, EntityAnimator.SetSpeedSlot)
                            _hitTime = Clock.GetNow(Clock.GetNowSlot)
                        End If
                    ElseIf Level = 6 Then
                        If CType(Context, PedContext).IsActive2 Then
                            Holder04.Invoke(Context, Holder04.Holder04Slot14)
                        End If
                        ' The final hold is 250 ms, or 500 ms when fleeing, measured from the
                        ' stage-6 clock.
                        Dim waitTime As Integer = 250
                        If IsFleeing Then
                            waitTime = 500
                        End If
                        If TimeSpanMath.TotalMilliseconds(TimeMath.Subtract(Clock.GetNow(Clock.GetNowSlot), _hitTime, TimeMath.SubtractSlot), TimeSpanMath.TotalMillisecondsSlot) > waitTime Then
                            Holder30.Invoke(Me, False, Holder30.Holder30Slot13)
                        End If
                    End If
                End If
            End Sub

            ''' <summary>
            ''' The value is always forwarded to Holder30 first. The reset, context calls and
            ''' animation stop run only when a sequence was in progress, so a second Halt just
            ''' repeats the forwarding call.
            ''' </summary>
            Public Overrides Sub Halt(value As Boolean)
                Holder30.Invoke(Me, value, Holder30.Holder30Slot02)
                If Level > 0 Then
                    Level = 0
                    Holder12.Invoke(Context, Holder12.Holder12Slot07)
                    Holder27.Invoke(Context, Holder27.Holder27Slot01)
                    ' This stops the animation on whichever victim UpdateTarget stored last, with
                    ' a blend of 1.5.
                    AnimationPlayer.Stop(CType(_knockdownVictim, GTA.Ped), HashLookup.Lookup(14876, HashLookup.LookupSlot), HashLookup.Lookup(48226, HashLookup.LookupSlot), 1.5, AnimationPlayer.StopSlot)
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Two untyped slots with no behavior of their own in the code shown.
        ''' </summary>
        Public Class ActionQueueEntry
            Public FirstTarget As Object
            Public SecondTarget As Object
        End Class

        Public Enum TForcedFlightState As Integer
            none = 0
            idle = 1
            slow = 2
            fast = 3
            hyper = 4
        End Enum

        ''' <summary>
        ''' The values start at 1, so 0 is not a named sound. Stage 5 plays only basic and medium.
        ''' </summary>
        Public Enum TPunchHitSound As Integer
            basic = 1
            medium = 2
            strong = 3
        End Enum

        ''' <summary>
        ''' default_mode is 6, not 0; normal holds the zero value.
        ''' </summary>
        Public Enum TVisionMode As Integer
            normal = 0
            Vision1 = 1
            Vision2 = 2
            Vision3 = 3
            Vision4 = 4
            Vision5 = 5
            default_mode = 6
            Vision7 = 7
            Vision8 = 8
            Vision9 = 9
            Vision10 = 10
            Vision11 = 11
            Vision12 = 12
            Vision13 = 13
            Vision14 = 14
        End Enum
    End Class

    Partial Friend Class AttackState
        ''' <summary>
        ''' Only fields are declared here. DateTime fields start at DateTime.MinValue until
        ''' assigned, so an elapsed time measured against an unset one comes out very large.
        ''' </summary>
        Public Context As Object
        Public Source As Object
        Public LastEntity As Object
        Public Anchor As Object
        Private _groundTime As DateTime
        Private _airTime As DateTime
        Private _meleeTimestamp As DateTime
        Private _recoverTime As DateTime
        Private _attackStart As DateTime
        Private _aimPoint As GTA.Math.Vector3
        Private _dodgeStart As DateTime
        Private _blockStart As DateTime
        Private LastUpdate As DateTime
        Private _kickEnd As DateTime
        Private _flightStart As DateTime
        Private _lastHitTime As DateTime
        Private _cameraOffset As GTA.Math.Vector3
        Private Heading As GTA.Math.Vector3
        Private _forward As GTA.Math.Vector3
        Private LastShot As DateTime
        Private LastHit As DateTime
        Private Target As Object
        Private _moodStart As DateTime
        Private _lastHitTime2 As DateTime
    End Class
End Class
End Namespace
