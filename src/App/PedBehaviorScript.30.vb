' Runs one tick of a controlled ped's behaviour and keeps the ped's flags, timers, queues and
' effects in step with the world. Most stages are gated by time windows measured from stored
' timestamps or by ScanCounter multiples of 100 or 200. Several early returns end the tick before
' the later stages: the LastTick throttle, a matched convoy member and the target checks. Flags
' such as IsFinished, IsReady and IsGrounded are written here for other code to read. Some flags,
' such as IsFinished2, IsBlended and IsCalm, are only ever set to True in this method.
Imports GTA
Imports GTA.Native
Imports GTA.Math
Imports System.Runtime.CompilerServices
Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script
    Partial Friend Class PedContext
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub RunStateMachine()
            Dim stamp As DateTime
            Dim elapsed As TimeSpan
            Dim position As Vector3
            AnimationPlayer2.jea(HandleResolver.ick(ban, HandleResolver.ici), AnimationPlayer2.jdg)
            ControlUtil.kmv(Watcher, ControlUtil.kmo)
            ' The pending reset flag clears itself only after the elapsed value since ResetTime
            ' exceeds 200. While it is within that window it stays True across ticks.
            If IsResetPending Then
                stamp = Clock.iat(Clock.ias)
                elapsed = TimeMath.iav(stamp, ResetTime, TimeMath.iau)
                If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 200 Then
                    IsResetPending = False
                End If
            End If
            If IsActive Then
                Target = ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw)
                ' A LastValue of 0 marks "not yet seen". The first reading is only stored, so the
                ' HotkeyBinder calls fire only when the jbx reading later changes from a stored
                ' non-zero value.
                If LastValue = 0 Then
                    LastValue = EntityKeys.jcr(Target, EntityKeys.jbx)
                ElseIf LastValue <> EntityKeys.jcr(Target, EntityKeys.jbx) Then
                    LastValue = EntityKeys.jcr(Target, EntityKeys.jbx)
                    HotkeyBinder.ifi(Target, CType(Config, PedSettings).FlightMode, HotkeyBinder.iev)
                    ' Half of the jca reading goes through MathUtil2.igt, and Fix then truncates
                    ' the result toward zero before CInt. For example, a result of 3.5 is bound as
                    ' 3.
                    HotkeyBinder.ifi(Target, CInt(Fix(MathUtil2.igt(EntityKeys.jcr(Target, EntityKeys.jca) * 0.5, MathUtil2.ign))), HotkeyBinder.iew)
                End If
            Else
                ' While inactive, both grab timestamps are pinned to the current time, so any
                ' window measured from them restarts when the ped becomes active.
                CType(Data, Grabbing.GrabController).Deadline2 = Clock.iat(Clock.ias)
                CType(CType(Data, Grabbing.GrabController).Actor, Grabbing.GrabController.GrabAnimator).LastAnimTime = Clock.iat(Clock.ias)
            End If
            stamp = Clock.iat(Clock.ias)
            elapsed = TimeMath.iav(stamp, LastTick, TimeMath.iau)
            ' Everything below runs only once the elapsed value since LastTick reaches 200. This
            ' method never writes LastTick, so the gate depends on it being advanced elsewhere.
            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200 Then
                Return
            End If
            If EntityChecks.iio(CType(CachedEntity, Entity), EntityChecks.iie) AndAlso PedQuery.jpn(CachedEntity, PedQuery.jov) Then
                position = EntityPosition.iib(CachedEntity, EntityPosition.iht)
                ' The wait is applied only when the cached entity is valid and lies within 2.0
                ' units of the target.
                If VectorDistance.iir(position, EntityPosition.iib(Target, EntityPosition.iht), VectorDistance.iip) < 2.0F Then
                    PedWaits.khs(CType(CachedEntity, Entity), 1000, PedWaits.khq)
                End If
            End If
            IsFinished = ActionRunner.kin(Me, ActionRunner.kia)
            IsReady = ActionRunner.kin(Me, ActionRunner.kie)
            ' The 2000.0 application happens when ScanCounter is a multiple of 100, including 0,
            ' and both freshly read flags are False. ScanCounter is not incremented in this
            ' method.
            If Not IsFinished AndAlso Not IsReady AndAlso ScanCounter Mod 100 = 0 Then
                ForceApplier2.knz(Me, 2000.0, False, ForceApplier2.knx)
            End If
            ControlUtil.kmv(Me, ControlUtil.kmp)
            ControlUtil.kmv(Me, ControlUtil.kmq)
            ControlUtil.kmv(Me, ControlUtil.kmr)
            If IsReady Then
                FrameDelay.jkl(Me, 0.00005, FrameDelay.jkb)
            End If
            If EntityChecks.iio(CType(CType(Data, Grabbing.GrabController).Target, Entity), EntityChecks.iie) AndAlso EntityChecks.iio(CType(CType(Data, Grabbing.GrabController).Target, Entity), EntityChecks.iig) Then
                Dim member As ConvoyMember = FindEntry(CType(CType(Data, Grabbing.GrabController).Target, Entity))
                ' When the grabbed target maps to a convoy entry, that member is alerted and the
                ' rest of the tick is skipped.
                If member IsNot Nothing Then
                    AlertSystem.ken(member, True, AlertSystem.kea)
                    Return
                End If
            End If
            If ScanCounter Mod 100 = 0 Then
                ControlUtil.kmv(Me, ControlUtil.kmg)
            End If
            ControlUtil.kmv(Me, ControlUtil.kms)
            If ActionRunner.kin(Data, ActionRunner.kif) Then
                IsFinished2 = True
            End If
            ' With IsActive2 set, the ped either acts toward the stored TargetPosition or, when
            ' kig is false, refreshes TargetPosition from Position2 for a later tick.
            If IsActive2 Then
                If ActionRunner.kin(Data, ActionRunner.kig) Then
                    EntityActions.izr(Target, TargetPosition, EntityActions.izf)
                Else
                    TargetPosition = Position2
                End If
            End If
            IsGrounded = ActionRunner.kin(Me, ActionRunner.kih)
            ControlUtil.kmv(Owner, ControlUtil.kmt)
            If Not ActionCheck.jev(Data, ActionCheck.jeu) AndAlso Not ActionRunner.kin(Data, ActionRunner.kii) Then
                IsFinished2 = True
            End If
            If ActionRunner.kin(Data, ActionRunner.kig) OrElse ActionRunner.kin(Data, ActionRunner.kij) Then
                IsBlended = True
                IsCalm = True
            End If
            If IsActive AndAlso IsFinished AndAlso ActionRunner.kin(Target, ActionRunner.kik) Then
                ControlUtil.kmv(Me, ControlUtil.kmu)
            End If
            stamp = Clock.iat(Clock.ias)
            elapsed = TimeMath.iav(stamp, LastHitTime, TimeMath.iau)
            ' The hit window is edge-handled. While it lasts, koa runs on every tick and HitFlag
            ' is latched unless IsActive3 is set. After it passes, kob runs exactly once as
            ' HitFlag is cleared.
            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200 Then
                If Not IsActive3 Then
                    HitFlag = True
                End If
                CameraUtil.kou(Me, CameraUtil.koa)
            ElseIf HitFlag Then
                HitFlag = False
                CameraUtil.kou(Me, CameraUtil.kob)
            End If
            CameraUtil.kou(Me, CameraUtil.koc)
            Game.Animation.PrimaryChance = Chance.iwu(Me, Chance.iwg)
            Game.Animation.SecondaryChance = Chance.iwu(Me, Chance.iwh)
            ' The outer test includes the jou query but the inner test does not. When only that
            ' query holds, kml and the optional itl still run, but the tick continues.
            If Not ActionCheck.jev(Target, ActionCheck.jee) OrElse PedQuery.jpn(Target, PedQuery.jou) OrElse ActionCheck.jev(Target, ActionCheck.jej) OrElse EntityChecks.iio(EntityLookup.jgh(Target, EntityLookup.jgf), EntityChecks.iie) OrElse EntityChecks.iio(EntityLookup.jgh(Target, EntityLookup.jgg), EntityChecks.iie) Then
                ControlUtil.kmv(Me, ControlUtil.kml)
                If IsActive2 Then
                    ActionInvoker.itl(Me, True, False, ActionInvoker.ith)
                End If
                If Not ActionCheck.jev(Target, ActionCheck.jee) OrElse ActionCheck.jev(Target, ActionCheck.jej) OrElse EntityChecks.iio(EntityLookup.jgh(Target, EntityLookup.jgf), EntityChecks.iie) OrElse EntityChecks.iio(EntityLookup.jgh(Target, EntityLookup.jgg), EntityChecks.iie) Then
                    Return
                End If
            End If
            CameraUtil.kou(Me, CameraUtil.kod)
            ' A queued special attack is promoted only when it is non-zero, kia is false and
            ' IsEnabled is False. Resetting the queue to none makes each request promote once.
            If CInt(_pendingSpecialAttack) <> 0 AndAlso Not ActionRunner.kin(Me, ActionRunner.kia) AndAlso Not IsEnabled Then
                _activeSpecialAttack = _pendingSpecialAttack
                _pendingSpecialAttack = TSpecialAttack.none
            End If
            If ActiveEffect IsNot Nothing Then
                stamp = Clock.iat(Clock.ias)
                elapsed = TimeMath.iav(stamp, EffectStartTime, TimeMath.iau)
                ' An active effect is stopped and dropped once more than 1000 has elapsed since
                ' EffectStartTime.
                If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 1000 Then
                    EffectStopper.jwe(ActiveEffect, True, 0, EffectStopper.jwc)
                    ActiveEffect = Nothing
                End If
            End If
            ActionRunner.kin(Me, ActionRunner.kia)
            If GetEntityCount(Entities) > 0 Then
                ' The loop removes from the end until the count is below StackDepth. For example,
                ' 5 entries with a StackDepth of 3 remove the last three and leave 2.
                While GetEntityCount(Entities) >= StackDepth
                    RemoveEntityAt(Entities, GetEntityCount(Entities) - 1)
                End While
                ' The front entry becomes CachedEntity only when jjq succeeds or there is no
                ' anchor yet. Removing index 0 keeps first-in order.
                If ScriptInvoker2.jjq(Me, True, ScriptInvoker2.jjn) OrElse LastAnchor Is Nothing Then
                    CachedEntity = Entities(0)
                    RemoveEntityAt(Entities, 0)
                    ActionInvoker.itl(Me, False, False, ActionInvoker.iti)
                    FlagSetter.jjj(Me, False, False, FlagSetter.jji)
                End If
                If LastAnchor IsNot Nothing AndAlso CType(LastAnchor, StateBase).IsReady Then
                    ClearEntities(Entities)
                End If
            End If
            ' Iterating backwards keeps RemoveBeaconAt from shifting beacons not yet visited. Any
            ' exception from a beacon's update removes that beacon.
            For index As Integer = GetBeaconCount(Beacons) - 1 To 0 Step -1
                Try
                    CameraUtil.kou(Beacons(index), CameraUtil.koe)
                Catch ex As Exception
                    RemoveBeaconAt(Beacons, index)
                End Try
            Next
            ' Each state of the character takes its per-tick step (UpdateTarget; a state at Level 0
            ' returns at once), and so does the ground slam's hit (ApplyDamage, ApplyHit to StopEffects).
            For Each state As StateBase In Candidates
                state.UpdateTarget()
            Next
            CType(BankKey, PedDamageHandler).ApplyDamage()
            CameraUtil.kou(Data, CameraUtil.kof)
            CameraUtil.kou(Me, CameraUtil.kog)
            CameraUtil.kou(Me, CameraUtil.koh)
            CameraUtil.kou(Me, CameraUtil.koi)
            CameraUtil.kou(Me, CameraUtil.koj)
            CameraUtil.kou(Handle3, CameraUtil.kok)
            stamp = Clock.iat(Clock.ias)
            elapsed = TimeMath.iav(stamp, LastNativeCall, TimeMath.iau)
            ' LastNativeCall is updated before the call, so the native runs at most once per
            ' window of more than 1000, even if the call throws.
            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 1000 Then
                LastNativeCall = Clock.iat(Clock.ias)
                NativeInvoker.jhd(CType(9155205527417199359L, Hash), New InputArgument() {NativeArgs.ivz(CType(Target, Ped), NativeArgs.ivy)}, NativeInvoker.jhc)
            End If
            If _ragdollTriggered Then
                _ragdollTriggered = False
            End If
            If ScanCounter Mod 100 = 0 Then
                ' Movement is judged from Distance3 against 0.2. The same flag feeds three of the
                ' EntityFlags arguments.
                Dim moving As Boolean = Distance3 > 0.2
                EntityFlags.knj(CType(Target, Entity), False, moving, True, moving, moving, False, False, False, EntityFlags.kni)
                AlertSystem.ken(Target, False, AlertSystem.keb)
                AnimationControl.irf(Target, False, AnimationControl.iqy)
                ' IsStumbling records that irb was switched on, so that irb is switched off only
                ' once, when movement resumes.
                If Not moving Then
                    AnimationControl.irf(Target, True, AnimationControl.irb)
                    IsStumbling = True
                ElseIf IsStumbling Then
                    IsStumbling = False
                    AnimationControl.irf(Target, False, AnimationControl.irb)
                End If
            End If
            position = EntityPosition.iib(Target, EntityPosition.ihv)
            MaxSpeed = VectorDistance2.jqe(position, VectorDistance2.jqd)
            position = New Vector3()
            ' position is reset to a zero vector before being passed to kow. When kow returns
            ' False, MaxSpeed is negated, which gives the magnitude a sign.
            If Not PedOps.kow(CType(Target, Entity), position, PedOps.kov) Then
                MaxSpeed *= -1
            End If
            position = EntityPosition.iib(Target, EntityPosition.ihv)
            ' Exponential smoothing with factor 0.1: a Distance2 of 10 and a new reading of 20
            ' give 11.
            Distance2 += (VectorDistance2.jqe(position, VectorDistance2.jqd) - Distance2) * 0.1
            PedTasks2.knu(CType(Target, Ped), PedTasks2.knn)
            RagdollUtil.koy(CType(Target, Ped), 5000, False, True, RagdollUtil.kox)
            CameraUtil.kou(Me, CameraUtil.kol)
            CameraUtil.kou(Me, CameraUtil.kom)
            CameraUtil.kou(Me, CameraUtil.kon)
            If ScanCounter Mod 200 = 0 Then
                Dim speech As String = ""
                Dim isClose As Boolean = False
                ' The speech text follows a priority order: Token when close (Distance3 below
                ' CooldownTimer and the reading below 8.0), then Tag when IsActive3 is set, then
                ' Handle within 200 of this context's Deadline2, and otherwise Cache. This
                ' Deadline2 is the context's own field, not the grab controller's field set above.
                If Distance3 < CType(Config, PedSettings).CooldownTimer Then
                    position = EntityPosition.iib(Target, EntityPosition.ihv)
                    isClose = VectorDistance2.jqe(position, VectorDistance2.jqd) < 8.0F
                End If
                If isClose Then
                    speech = CStr(CType(Config, PedSettings).Token)
                ElseIf IsActive3 Then
                    speech = CStr(CType(Config, PedSettings).Tag)
                Else
                    stamp = Clock.iat(Clock.ias)
                    elapsed = TimeMath.iav(stamp, Deadline2, TimeMath.iau)
                    If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200 Then
                        speech = CStr(CType(Config, PedSettings).Handle)
                    Else
                        speech = CStr(CType(Config, PedSettings).Cache)
                    End If
                End If
                ' An empty selection stops speech only if the ped was speaking, so the stop call
                ' is not repeated on every 200th tick.
                If speech <> "" Then
                    Effects.kpa(CType(Target, Ped), speech, 1.0, Effects.koz)
                    IsSpeaking = True
                ElseIf IsSpeaking Then
                    IsSpeaking = False
                    SpeechControl.khg(CType(Target, Ped), 1.0, SpeechControl.khf)
                End If
            End If
            CameraUtil.kou(Me, CameraUtil.koo)
            CameraUtil.kou(Me, CameraUtil.kop)
            CameraUtil.kou(Me, CameraUtil.koq)
            CameraUtil.kou(Me, CameraUtil.kor)
            ' A pending push is consumed once. Its vector starts from the player-side ped's
            ' position, passed through iux with 15.0, combined with a vector scaled by 200.0.
            If PushPending Then
                PushPending = False
                position = EntityPosition.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityPosition.iht)
                Dim push As Vector3 = VectorMath.iyt(VectorOps.isl(RotationFactory.iux(position, 15.0F, RotationFactory.iuw), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 200.0F, FloatMath.ise), VectorOps.isj), VectorMath.iyq)
                If IsArmed2 Then
                    Dim drift As Vector3 = VectorRandom.ixk(False, False, VectorRandom.ixj)
                    ' Zeroing Z keeps the random drift horizontal before it is scaled by 10 and
                    ' added to the position.
                    drift.Z = 0.0F
                    push = VectorMath.iyt(VectorOps.isl(VectorOps.isl(EntityPosition.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityPosition.iht), FloatMath.isf(drift, 10.0F, FloatMath.ise), VectorOps.isj), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 200.0F, FloatMath.ise), VectorOps.isj), VectorMath.iyq)
                End If
                EntityForceUtil.isn(CType(Target, Entity), VectorOps.isl(push, VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), False, EntityForceUtil.ism)
            End If
            ' IsFinished is read again at the end so that code outside this method sees the state
            ' after this tick's changes, not the value read before them.
            IsFinished = ActionRunner.kin(Me, ActionRunner.kia)
        End Sub
    End Class
End Class
End Namespace
