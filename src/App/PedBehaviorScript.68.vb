' Two nested state classes on a ped context share the same state: the HeldEntity, the
' _targetEntity and a numeric Level. ChaseBehavior runs a held entity's hit reaction, pins it to
' the target's right hand once a short delay has passed, and undoes that work in Halt. AimTask
' picks up a held entity in AcquireTarget, which moves Level from 0 to 1, and its other methods
' move Level to 10, 30 or 50 while stamping a time. The query methods read only Level, time stamps
' and HeldPed. Halt resets Level to 0, so AcquireTarget can then accept a new entity.
Imports GTA
Imports GTA.Math
Imports System.Runtime.CompilerServices

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Friend Class ChaseBehavior
                Inherits StateBase

                ''' <summary>
                ''' Shared slot read by HasNoInstance and GetInstance; GetInstance uses DirectCast,
                ''' so any value stored here must be a ChaseBehavior or Nothing.
                ''' </summary>
                Friend Shared _activeInstance As Object

                ''' <summary>
                ''' Each call first gates on a FlagB check of the held entity, then applies pain and
                ''' effects. If playReaction is set, it takes exactly one of four routes:
                ''' ragdoll-and-attach when not busy, reset timing when arms were raised or the
                ''' ragdoll check passes, wait out the 150 ms delay, or pin to the target's hand and
                ''' drive a clip. The method is meant to be called repeatedly, because several
                ''' branches return after one step and rely on a later call to continue.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Friend Sub RunReaction(Optional playReaction As Boolean = True)
                    Dim isMissing As Boolean = Not EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.FlagB)
                    If isMissing Then
                        Return
                    End If

                    ' These two steps run before playReaction is tested, so a call with
                    ' playReaction False still applies the pain type and the 2000 effect.
                    Holder25.Apply(Me, CType(HeldEntity, Entity), Global.Game.Animation.TPainType.pain_long, Holder25.Holder25Slot01)
                    EffectPlayer.Play(CType(HeldEntity, Entity), CType(_targetEntity, Entity), 2000, EffectPlayer.Token)

                    Dim shouldReact As Boolean = playReaction
                    If Not shouldReact Then
                        Return
                    End If

                    Dim isIdle As Boolean = Not ActionCheck.IsBusy(HeldEntity, ActionCheck.Token)
                    If isIdle Then
                        ' When the held entity is not busy, it ragdolls for 2000/2000 and is
                        ' attached to the entity held by _entity. The early return means the hand
                        ' pose below is never set in the same call.
                        PedRagdoll.Start(CType(HeldEntity, Ped), 2000, 2000, Global.Game.Animation.TRagdollType.arms_windMill, True, True, False, PedRagdoll.Token)
                        EntityAttach.Attach(CType(HeldEntity, Entity), CType(DirectCast(_entity, Global.Game.Animation.EntityHolder).HeldEntity, Entity), 0, 0, New Vector3(), New Vector3(), New Vector3(), True, 0.0, False, False, False, 0, EntityAttach.Token)
                        Return
                    End If

                    ' Clearing the flag and restamping _spawnTime restarts the 150 ms wait, so the
                    ' hand attachment happens only on a later call.
                    Dim wereArmsRaised As Boolean = _armsRaised
                    If wereArmsRaised Then
                        _armsRaised = False
                        _spawnTime = Clock.GetTime(Clock.Token)
                    End If

                    ' When the FlagC check passes, the animation run is followed by a
                    ' disable/enable pair, and _spawnTime is restamped so the delay starts over
                    ' once this state ends.
                    Dim isRagdoll As Boolean = EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.FlagC)
                    If isRagdoll Then
                        AnimationPlayer2.Run(BoneLookup.Find(CType(HeldEntity, Ped), BoneLookup.Token), AnimationPlayer2.Token)
                        AnimationControl.SetEnabled(CType(HeldEntity, Ped), False, AnimationControl.Token)
                        AnimationControl.SetEnabled(CType(HeldEntity, Ped), True, AnimationControl.Token)
                        _spawnTime = Clock.GetTime(Clock.Token)
                        Return
                    End If

                    Dim currentTime As Date = Clock.GetTime(Clock.Token)
                    Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, _spawnTime, TimeMath.Token)
                    ' The comparison is strict. With _spawnTime at 12.000 s and the current time
                    ' at 12.151 s, 151 > 150 and the method continues; at exactly 150 ms it
                    ' returns and waits for the next call.
                    Dim isLongEnough As Boolean = TimeSpanMath.GetMilliseconds(elapsed, TimeSpanMath.Token) > 150.0
                    If Not isLongEnough Then
                        Return
                    End If

                    ' _hasStumbled picks one of two poses. Both attach to the target's right-hand
                    ' bone offset, but they use different position and rotation vectors and
                    ' different clips.
                    Dim stumbled As Boolean = _hasStumbled
                    If stumbled Then
                        ' Stumbled pose: the entity sits at (-0.12, -0.33, 0.05) with rotation
                        ' (55, -20, 147) relative to the hand offset.
                        EntityLinker.Attach(CType(HeldEntity, Entity), CType(_targetEntity, Entity), 0, BoneOffsets.GetOffset(_targetEntity, Bone.SKEL_R_Hand, BoneOffsets.Token), New Vector3(-0.12F, -0.33F, 0.05F), New Vector3(55.0F, -20.0F, 147.0F), False, False, False, True, True, False, EntityLinker.Token)

                        ' If the clip is not yet playing, it is started at start phase
                        ' 0.141075097322464 with blend in 8.0 and blend out -8.0. The return
                        ' leaves the phase correction to the next call.
                        Dim notPlaying As Boolean = Not EntityCheck.IsPlaying(CType(HeldEntity, Entity), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96802, HashLookup.Token), 1.0, EntityCheck.Token)
                        If notPlaying Then
                            PedAnimator.PlayAnim(CType(HeldEntity, Ped), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96802, HashLookup.Token), 8.0, Global.Game.Animation.animFlags.unk2_air, False, 1.0, 0.141075097322464, True, "", -8.0, -1, False, PedAnimator.Token)
                            Return
                        End If

                        ' Once the clip is playing, it is re-applied at rate 1.0 in ModeA. The
                        ' phase is then pinned at 0.231075097322464, which is the start phase plus
                        ' 0.09, whenever the check says the clip is not at that point.
                        EntityAnimator.Apply(CType(HeldEntity, Entity), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96802, HashLookup.Token), 1.0, EntityAnimator.ModeA)

                        Dim notAtPhase As Boolean = Not EntityCheck.IsPlaying(CType(HeldEntity, Entity), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96802, HashLookup.Token), 0.231075097322464, EntityCheck.Token)
                        If notAtPhase Then
                            EntityAnimator.Apply(CType(HeldEntity, Entity), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96802, HashLookup.Token), 0.231075097322464, EntityAnimator.ModeB)
                        End If
                    Else
                        ' Non-stumbled pose: offset (-0.2, -0.25, 0.04) and rotation (-65, 59.55,
                        ' -71) on the same hand bone.
                        EntityLinker.Attach(CType(HeldEntity, Entity), CType(_targetEntity, Entity), 0, BoneOffsets.GetOffset(_targetEntity, Bone.SKEL_R_Hand, BoneOffsets.Token), New Vector3(-0.2F, -0.25F, 0.04F), New Vector3(-65.0F, 59.55F, -71.0F), False, False, False, True, True, False, EntityLinker.Token)

                        Dim notPlaying As Boolean = Not EntityCheck.IsPlaying(CType(HeldEntity, Entity), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96744, HashLookup.Token), 1.0, EntityCheck.Token)
                        If notPlaying Then
                            ' This branch starts its clip at 0.178589971065521. The pinned phase
                            ' below is 0.318589971065521, which is that value plus 0.14.
                            PedAnimator.PlayAnim(CType(HeldEntity, Ped), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96744, HashLookup.Token), 8.0, Global.Game.Animation.animFlags.unk2_air, False, 1.0, 0.178589971065521, True, "", -8.0, -1, False, PedAnimator.Token)
                            Return
                        End If

                        EntityAnimator.Apply(CType(HeldEntity, Entity), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96744, HashLookup.Token), 1.0, EntityAnimator.ModeA)

                        Dim notAtPhase As Boolean = Not EntityCheck.IsPlaying(CType(HeldEntity, Entity), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96744, HashLookup.Token), 0.318589971065521, EntityCheck.Token)
                        If notAtPhase Then
                            EntityAnimator.Apply(CType(HeldEntity, Entity), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96744, HashLookup.Token), 0.318589971065521, EntityAnimator.ModeB)
                        End If
                    End If
                End Sub

                ''' <summary>
                ''' Halt acts only when Level is above 0, so a second call after the first does
                ''' nothing. It clears Level, releases alerts when asked, stops a fixed set of clips
                ''' on the target with blend 1.5, and then removes the held entity if the FlagA
                ''' check passes. Once the entity has been removed, a clip on that entity is stopped
                ''' only if the FlagB check still passes.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Overrides Sub Halt(releaseTargets As Boolean)
                    Dim hasLevel As Boolean = Level > 0
                    If Not hasLevel Then
                        Return
                    End If

                    ' Level is zeroed before any other teardown, so the guard above makes the rest
                    ' run once per activation.
                    Level = 0

                    Dim shouldRelease As Boolean = releaseTargets
                    If shouldRelease Then
                        ' Alerts on both _pendingTarget and _entity are switched off only when
                        ' releaseTargets is True; the clip stops below happen either way.
                        AlertSystem.SetActive(_pendingTarget, False, AlertSystem.FlagA)
                        AlertSystem.SetActive(_entity, False, AlertSystem.FlagA)
                    End If

                    Holder12.Invoke(Context, Holder12.Holder12Slot07)
                    Holder27.Invoke(Context, Holder27.Holder27Slot01)

                    AnimationPlayer.Stop(CType(_targetEntity, Ped), HashLookup.Lookup(14876, HashLookup.Token), HashLookup.Lookup(96638, HashLookup.Token), 1.5, AnimationPlayer.Token)
                    AnimationPlayer.Stop(CType(_targetEntity, Ped), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(52344, HashLookup.Token), 1.5, AnimationPlayer.Token)
                    AnimationPlayer.Stop(CType(_targetEntity, Ped), HashLookup.Lookup(14694, HashLookup.Token), HashLookup.Lookup(96300, HashLookup.Token), 1.5, AnimationPlayer.Token)

                    ' The two extra clip stops run only when the context's IsActive2 is False, so
                    ' those clips stay on the target while IsActive2 is set.
                    Dim isInactive As Boolean = Not DirectCast(Context, PedContext).IsActive2
                    If isInactive Then
                        AnimationPlayer.Stop(CType(_targetEntity, Ped), HashLookup.Lookup(14074, HashLookup.Token), HashLookup.Lookup(96444, HashLookup.Token), 1.5, AnimationPlayer.Token)
                        AnimationPlayer.Stop(CType(_targetEntity, Ped), HashLookup.Lookup(14824, HashLookup.Token), HashLookup.Lookup(96564, HashLookup.Token), 1.5, AnimationPlayer.Token)
                    End If

                    AnimationPlayer.Stop(CType(_targetEntity, Ped), HashLookup.Lookup(14764, HashLookup.Token), HashLookup.Lookup(50920, HashLookup.Token), 1.5, AnimationPlayer.Token)
                    AnimationPlayer.Stop(CType(_targetEntity, Ped), HashLookup.Lookup(96346, HashLookup.Token), HashLookup.Lookup(96406, HashLookup.Token), 1.5, AnimationPlayer.Token)

                    ' The held entity is removed only if the FlagA check passes; otherwise Halt
                    ' ends with the target's clips already stopped.
                    Dim heldExists As Boolean = EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.FlagA)
                    If Not heldExists Then
                        Return
                    End If

                    EntityCleanup.Remove(HeldEntity, EntityCleanup.Token)

                    ' This check runs after EntityCleanup.Remove, so the final clip stop depends
                    ' on the entity still passing FlagB after removal.
                    Dim heldAlive As Boolean = EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.FlagB)
                    If Not heldAlive Then
                        Return
                    End If

                    ' This is the same clip pair as the non-stumbled pose in RunReaction, stopped
                    ' with 1.0.
                    AnimationPlayer.Stop(CType(HeldEntity, Ped), HashLookup.Lookup(13486, HashLookup.Token), HashLookup.Lookup(96744, HashLookup.Token), 1.0, AnimationPlayer.Token)
                End Sub

                ''' <summary>
                ''' Returns True while the shared slot is Nothing; GetInstance would return Nothing
                ''' in that case.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Friend Shared Function HasNoInstance() As Boolean
                    Return _activeInstance Is Nothing
                End Function

                <MethodImpl(MethodImplOptions.NoInlining)>
                Friend Shared Function GetInstance() As ChaseBehavior
                    Return DirectCast(_activeInstance, ChaseBehavior)
                End Function
            End Class

            Partial Public Class AimTask
                Inherits StateBase

                ''' <summary>
                ''' Stamped with the clock by AcquireTarget, ResetCooldown, BeginPursuit and
                ''' ReleaseTarget when it does not drop the attachment.
                ''' </summary>
                Private _lastChangeTime As Date
                Private _targetEntity As Object
                ''' <summary>
                ''' HeldPed is cast to BodyHit by CanSeeTarget and ReleaseTarget. AcquireTarget sets
                ''' it to Nothing, and so does ReleaseTarget when it drops the attachment.
                ''' </summary>
                Public HeldPed As Object
                ''' <summary>
                ''' Set by BeginPursuit; a zero vector there is replaced by a point computed from
                ''' the target's bone offset.
                ''' </summary>
                Private _aimPoint As Vector3
                ''' <summary>
                ''' IsOverdue measures elapsed time from this stamp.
                ''' </summary>
                Private _lastSwitchTime As Date
                Private _aimPoint2 As Vector3
                Private _cachedEntity As Object
                Private _cooldownStart As Date
                ''' <summary>
                ''' Snapshot of the context's IsActive2, taken when ResetCooldown passes its check.
                ''' </summary>
                Private _isBleeding As Boolean
                Private _phase As Byte
                Private _ragdollData As Object
                Friend Shared ActiveState As Object

                ''' <summary>
                ''' Starts with no HeldPed, no cached entity or ragdoll data, zero aim points, phase
                ''' 0 and the bleeding flag clear. Level is left to the base constructor.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Sub New(owner As PedContext, Optional index As Integer = -1)
                    MyBase.New(owner, index)

                    Diagnostics2.Touch(Diagnostics2.MarkerA)
                    Diagnostics2.Touch(Diagnostics2.MarkerB)

                    HeldPed = Nothing
                    _aimPoint = New Vector3()
                    _aimPoint2 = New Vector3()
                    _cachedEntity = Nothing
                    _isBleeding = False
                    _phase = 0
                    _ragdollData = Nothing
                End Sub

                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Overrides Sub AcquireTarget(ByRef target As Entity, Optional position As Vector3 = Nothing, Optional enable As Boolean = True)
                    ' _targetEntity is refreshed from the context on every call, even when the
                    ' Level guard below rejects the call.
                    _targetEntity = DirectCast(Context, PedContext).Target

                    ' StateHooks.Begin also runs before the guard, so it sees every call,
                    ' including calls made while a target is already held.
                    StateHooks.Begin(Me, target, position, enable, StateHooks.Token)

                    ' Only an idle state (Level 0) accepts a new held entity; any other Level
                    ' leaves HeldEntity unchanged.
                    Dim isIdle As Boolean = Level = 0
                    If Not isIdle Then
                        Return
                    End If

                    HeldEntity = target

                    ' If the grab controller's target passes the FlagA check, it replaces the
                    ' entity passed in, and the checks below apply to that replacement.
                    Dim grabTargetExists As Boolean = EntityChecks.Check(CType(DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Target, Entity), EntityChecks.FlagA)
                    If grabTargetExists Then
                        HeldEntity = DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Target
                    End If

                    Dim isMissing As Boolean = Not EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.FlagA)
                    If isMissing Then
                        Return
                    End If

                    Dim isDead As Boolean = Not EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.FlagB)
                    If isDead Then
                        Return
                    End If

                    ' Two filter matches against the cached model reference each abort the call.
                    ' Level then stays 0, but HeldEntity keeps the new value.
                    Dim isExcluded As Boolean = EntityFilter.Matches(PedBehaviorScript.CachedModelRef, CType(HeldEntity, Entity), EntityFilter.FlagA)
                    If isExcluded Then
                        Return
                    End If

                    Dim isBlocked As Boolean = EntityFilter.Matches(PedBehaviorScript.CachedModelRef, CType(HeldEntity, Entity), EntityFilter.FlagB)
                    If isBlocked Then
                        Return
                    End If

                    ' The alert, the zone dispatch and the self dispatch happen only after every
                    ' check has passed, just before Level becomes 1.
                    AlertSystem.SetActive(DirectCast(Context, PedContext).ZoneKey, True, AlertSystem.FlagC)
                    Dispatcher.Dispatch(DirectCast(Context, PedContext).ZoneKey, False, Dispatcher.FlagA)
                    Dispatcher.Dispatch(Me, True, Dispatcher.FlagB)

                    ' The alert on the grab controller's handle is raised only while its action is
                    ' running.
                    Dim isRunning As Boolean = ActionRunner.IsRunning(DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Handle, ActionRunner.Token)
                    If isRunning Then
                        AlertSystem.SetActive(DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Handle, True, AlertSystem.FlagB)
                    End If

                    ' Level 1 makes IsTimerActive True, but IsRunning stays False because it
                    ' requires Level above 1.
                    Level = 1
                    IsFleeing = False
                    IsInterrupted = False

                    Dim heldExists As Boolean = EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.FlagA)
                    If heldExists Then
                        Dim targetPosition As Vector3 = EntityPosition.Get(_targetEntity, EntityPosition.Token)
                        ' The sound plays only when the target is more than 1.5 units from the
                        ' computed position. At 2.0 it plays; at exactly 1.5 it does not.
                        Dim isFar As Boolean = VectorDistance.Distance(targetPosition, Holder24.GetPosition(Me, False, 1.0, Holder24.Holder24Slot01), VectorDistance.Token) > 1.5
                        If isFar Then
                            AudioUtil.Play(Context, CType(HeldEntity, Entity), 1, True, 0.75, AudioUtil.Token)
                        End If
                    End If

                    Offset = New Vector3()
                    HeldPed = Nothing

                    Dim stillExists As Boolean = EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.FlagA)
                    If stillExists Then
                        ' The held entity is told to follow the target ped with 3.0 and 2000, and
                        ' only if it still passes the FlagA check.
                        PedTasks.Follow(CType(HeldEntity, Entity), CType(_targetEntity, Ped), 3.0, 2000, PedTasks.Token)
                    End If

                    _lastChangeTime = Clock.GetTime(Clock.Token)
                End Sub

                ''' <summary>
                ''' True for any Level above 0; this is the same condition Halt uses to decide
                ''' whether to do anything.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Function IsTimerActive() As Boolean
                    Dim isActive As Boolean = Level > 0
                    Return isActive
                End Function

                ''' <summary>
                ''' Only a Level above 4 can be overdue. For example, with Level 10, Priority 500
                ''' and 600 ms since _lastSwitchTime, the result is True; with Level 1 it is False
                ''' whatever the time.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Overrides Function IsOverdue() As Boolean
                    Dim isReady As Boolean
                    If Level > 4 Then
                        Dim currentTime As Date = Clock.GetTime(Clock.Token)
                        Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, _lastSwitchTime, TimeMath.Token)
                        isReady = TimeSpanMath.GetMilliseconds(elapsed, TimeSpanMath.Token) > Priority
                    Else
                        isReady = False
                    End If

                    Dim result As Boolean
                    If isReady Then
                        result = True
                    Else
                        result = False
                    End If
                    Return result
                End Function

                ''' <summary>
                ''' Level 1 after AcquireTarget counts as not running; the Level values 10, 30 and
                ''' 50 count as running.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Overrides Function IsRunning() As Boolean
                    Dim isBusy As Boolean = Level > 1
                    Return isBusy
                End Function

                ''' <summary>
                ''' AndAlso stops the chain at the first failed test, so the BodyHit casts are
                ''' reached only when HeldPed is not Nothing. Even when the attachee passes both
                ''' tests, the result is True only while Level is 0.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Function CanSeeTarget() As Boolean
                    Dim result As Boolean
                    If HeldPed IsNot Nothing AndAlso
                       EntityChecks.Check(CType(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, Entity), EntityChecks.FlagA) AndAlso
                       EntityFilter.Matches(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, CType(_targetEntity, Entity), EntityFilter.FlagC) Then
                        result = Level = 0
                    Else
                        result = False
                    End If
                    Return result
                End Function

                ''' <summary>
                ''' Moves to Level 30 only when the Holder04 check passes; otherwise Level, the
                ''' bleeding snapshot and the time stamp stay unchanged.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Sub ResetCooldown()
                    Dim isAllowed As Boolean = Holder04.Check(Me, Holder04.Holder04Slot15)
                    If isAllowed Then
                        Level = 30
                        _isBleeding = DirectCast(Context, PedContext).IsActive2
                        _lastChangeTime = Clock.GetTime(Clock.Token)
                    End If
                End Sub

                ''' <summary>
                ''' Requires the same Holder04 check. It then stores the target and aim point, sets
                ''' the target ped's motion to 2.0, marks the context as blended, and moves to Level
                ''' 50.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Sub BeginPursuit(target As Entity, aimPoint As Vector3)
                    Dim canStart As Boolean = Holder04.Check(Me, Holder04.Holder04Slot15)
                    If Not canStart Then
                        Return
                    End If

                    HeldEntity = target
                    _aimPoint = aimPoint

                    ' A zero vector, including the default New Vector3(), counts as unset. It is
                    ' replaced by the target's bone offset along VecA scaled by 25, plus VecC
                    ' scaled by 5.
                    Dim isUnset As Boolean = VectorCompare.AreEqual(_aimPoint, New Vector3(), VectorCompare.Token)
                    If isUnset Then
                        _aimPoint = VectorOps.Add(BoneOps.Offset(_targetEntity, FloatMath.Scale(VectorFactory.Create(VectorFactory.VecA), 25.0F, FloatMath.Token), BoneOps.Token), FloatMath.Scale(VectorFactory.Create(VectorFactory.VecC), 5.0F, FloatMath.Token), VectorOps.Token)
                    End If

                    PedMotion.Apply(CType(_targetEntity, Ped), 2.0, PedMotion.Token)
                    DirectCast(Context, PedContext).IsBlended = True
                    Level = 50
                    _lastChangeTime = Clock.GetTime(Clock.Token)
                End Sub

                ''' <summary>
                ''' When dropAttachment is False, this moves to Level 10 and keeps HeldPed. When it
                ''' is True, it removes and redraws the attachee, dispatches FlagC and clears
                ''' HeldPed, without touching Level.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Sub ReleaseTarget(dropAttachment As Boolean)
                    Dim canRelease As Boolean = Holder04.Check(Me, Holder04.Holder04Slot15)
                    If Not canRelease Then
                        Return
                    End If

                    Dim shouldDrop As Boolean = dropAttachment
                    If Not shouldDrop Then
                        Level = 10
                        _lastChangeTime = Clock.GetTime(Clock.Token)
                        Return
                    End If

                    ' HeldPed is cast to BodyHit and its attachee is removed before the draw and
                    ' dispatch steps run.
                    EntityCleanup.Remove(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, EntityCleanup.Token)
                    Drawer.Draw(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, VectorFactory.Create(VectorFactory.VecB), VectorOps.Add(VectorFactory.Create(VectorFactory.VecD), VectorFactory.Create(VectorFactory.VecE), VectorOps.Token), Drawer.Token)
                    Dispatcher.Dispatch(Me, False, Dispatcher.FlagC)
                    HeldPed = Nothing
                End Sub
            End Class
        End Class
    End Class
End Namespace
