' Holds the state of one grab between an anchor ped and a target entity, and drives its animation
' playback, per-update upkeep and teardown. UpdateState is the main path: it settles the carrier,
' prepares the job, handles a missing target, re-resolves the anchor when linked, and runs the
' setup steps. It ends by unfreezing the held entity and freezing the target and the grabbed
' entity. PlayAnimation stamps _lastCheck, which HasCooldownElapsed measures against. remove and
' UpdateState's error path both run the same Cleaner.Clear call and release the job.
Option Strict On
Imports GTA
Imports GTA.Math

Namespace Grabbing
Partial Public Class GrabController
    ''' <summary>
    ''' Cast to Ped whenever an animation plays; UpdateState replaces it with the player's character
    ''' on each call while _isLinked is set.
    ''' </summary>
    Public Anchor As Object 'Ped
    ''' <summary>
    ''' Its existence decides most branches of UpdateState and IsIdle; UpdateState sets it to
    ''' Nothing when any step throws.
    ''' </summary>
    Public Target As Object
    Private AnimDict As Object 'String
    Private AnimName As Object 'String
    Private _elapsedSeconds As Double
    Private _speedMultiplier As Double
    Private _blendInDelay As Double
    Private _blendOutDelay As Double
    Private _isPaused As Boolean
    Private _lastTime As Double
    Public ActiveIndex As Short
    Private StartTime As DateTime
    Private AimPoint As Vector3
    Private _endedAt As DateTime
    Public Props As List(Of Prop)
    Public IsActive As Boolean
    ''' <summary>
    ''' Released through MessageSender, only after an existence check, by both remove and
    ''' UpdateState; UpdateState also unfreezes it when it is frozen.
    ''' </summary>
    Private _heldEntity As Object
    Public AltOffset As Vector3
    Public PositionOffset As Vector3
    Public EndOffset As Vector3
    Public Radius As Double
    Public Height As Double
    Public Level As Double
    Public MaxDistance As Double
    Public Threshold As Double
    Private _isLinked As Boolean
    Public DelayTime As Double
    Public Weight As Double
    Public IsLocked As Boolean
    Public IsLocked2 As Boolean
    ''' <summary>
    ''' Together with AnimClip, this is replayed by PlayAnimation after an interruption and by
    ''' PlayScaledAnimation on every call.
    ''' </summary>
    Public AnimClipDict As Object 'String
    Public AnimClip As Object 'String
    Public Duration As Double
    Private BaseOffset As Vector3
    Public IsLooping As Boolean
    Public Armed As Boolean
    Public HasWeapon As Boolean
    Public IsDead As Boolean
    Private IsHidden As Boolean
    Public CurrentBone As Bone
    Public HitBone As Bone
    Public IsFrozen As Boolean
    Public ClipName As Object
    Public BasePosition As Vector3
    Public BaseRotation As Vector3
    Private Mode As Byte
    Private BaseRange As Double
    Public Scale As Double
    Public Speed As Double
    Public Pitch As Double
    Public HasStarted As Boolean
    Public IsHostile As Boolean
    Private _primaryModel As Model
    Private _secondaryModel As Model
    Public IsSpawned As Boolean
    Public IsSeen As Boolean
    ''' <summary>
    ''' Shared, so it is resolved once for the class rather than per instance.
    ''' </summary>
    Public Shared ModelName As Object = HashLookup.Resolve(22600, HashLookup.ModelNames)
    Public CanMove As Boolean
    Public CanAttack As Boolean
    Private Index As Integer
    Public IsAlerted As Boolean
    Public IsFleeing As Boolean
    Private Velocity As Vector3
    Public HasCover As Boolean
    Public CoverPoint As Vector3
    Public EscapePoint As Vector3
    Public Attempts As Integer
    ''' <summary>
    ''' Written by PlayAnimation and read by HasCooldownElapsed as the start of its 200 ms window.
    ''' </summary>
    Private _lastCheck As DateTime
    Public IsReadyToCheck As Boolean
    ''' <summary>
    ''' One-shot flag: PlayAnimation clears it before replaying the clip, so the replay happens once
    ''' per setting.
    ''' </summary>
    Private _wasInterrupted As Boolean
    Public IsRagdoll As Boolean
    Public LastUpdate As DateTime
    Private Interrupted As Boolean
    Public IsSwitching As Boolean
    Public IsInterruptible As Boolean
    Public IsNear As Boolean
    Private IsBusy As Boolean
    Public IsFrozen2 As Boolean
    Private Deadline As DateTime
    Public Distance As Double
    Public Limit As Integer
    Public KillCount As Integer
    Private IsSuppressed As Boolean
    Public Intensity As Double
    Private Charges As Byte
    Private LastTime As DateTime
    Private Owner As Object
    Private Destination As Vector3
    Private HasHit As Boolean
    Private Radius2 As Double
    Private _isBusy As Boolean
    Public Group As Object
    Public IdleAnimDict As Object
    Public Handler As Object
    Public Callback As Object
    Public RunAnimName As Object
    Public Listener As Object
    Public Context As Object
    Public CurrentAnimDict As Object
    Public BlendWeight As Double
    Public Accuracy As Double
    Public BalanceThreshold As Double
    Public AimPoint2 As Vector3
    Public LateralImpulse As Vector3
    Public BaseImpulse As Vector3
    Public Anchor2 As Vector3
    Public Energy As Double
    Public DampingA As Double
    Public DampingB As Double
    Public Damping As Double
    Public CanSeePlayer As Boolean
    Public CanHear As Boolean
    Public Aggression As Double
    Public Facing As Vector3
    Public State As Byte
    Public LastSeen As DateTime
    Private _wasDamaged As Boolean
    Public LastHit As DateTime
    Public IsTriggered As Boolean
    Private _smoothing As Double
    Public SpawnDelay As Double
    Public Index2 As Integer
    Public BlendRatio As Double
    Public AnimDict2 As Object
    Public AnimName2 As Object
    Public Cost As Double
    Public Radius3 As Double
    Public Bonus As Double
    Public Duration2 As Double
    Public Limit2 As Double
    Public Floor As Double
    Private Velocity2 As Vector3
    ''' <summary>
    ''' When set, the next UpdateState skips the controller setup block, clears this flag and runs a
    ''' PedQuery reset instead.
    ''' </summary>
    Private _isQueued As Boolean
    Public Deadline2 As DateTime
    Private Suppressed As Boolean
    Private StartTime2 As DateTime
    Private SeenHandles As List(Of Integer)
    ''' <summary>
    ''' Treated as an EntityHolder; UpdateState raises a release on it and drops it once the target
    ''' no longer exists.
    ''' </summary>
    Private Carrier As Object
    Public Handle As Object
    Public AnimDictionary As Object
    Public AnimName3 As Object
    Private _cachedObj As Object
    Public Expiry As DateTime
    Public HandledPeds As List(Of Integer)
    Public DensityScale As Double
    Public CachedMaxIndex As Integer
    Private _isFlagged As Boolean
    Public CachedIndex As Integer
    Private _currentState As Byte
    Private _nextCheckAt As DateTime
    Public GrabBone As Bone
    Public BasePosition2 As Vector3
    Private LastCheckTime As DateTime
    Public Actor As Object
    Public IsEnabled As Boolean
    Private _waitUntil As DateTime

    ''' <summary>
    ''' Clear and ReleaseJob share a Try whose Catch is empty, so the held entity is still released
    ''' even when either of them throws.
    ''' </summary>
    Public Sub remove()
        Try
            Cleaner.Clear(Me, True, True, True, False, False, Cleaner.Everything)
            JobRunner.Run(Me, JobRunner.ReleaseJob)
        Catch ex As Exception
        End Try
        If EntityChecks.Check(DirectCast(Me._heldEntity, Entity), EntityChecks.ExistsCheck) Then
            MessageSender.Send(Me._heldEntity, MessageSender.Release)
        End If
    End Sub

    Public Sub PlayAnimation()
        ' The stamp is taken on every call, not only when a clip replays, so each call restarts
        ' the HasCooldownElapsed window.
        Me._lastCheck = Clock.Read(Clock.CurrentTime)
        If Me._wasInterrupted Then
            Me._wasInterrupted = False
            AnimationPlayer.sayFromPed(DirectCast(Me.Anchor, Ped), DirectCast(Me.AnimClipDict, String), DirectCast(Me.AnimClip, String), 1.5, AnimationPlayer.FromPed)
        End If
    End Sub

    Friend Function HasCooldownElapsed() As Boolean
        ' A set IsReadyToCheck bypasses the timing check.
        If Me.IsReadyToCheck Then
            Return True
        End If
        Dim current As DateTime = Clock.Read(Clock.CurrentTime)
        Dim elapsed As TimeSpan = TimeMath.Compute(current, Me._lastCheck, TimeMath.Difference)
        ' Returns True while under 200 ms have passed since _lastCheck: with 150 ms elapsed it
        ' gives True, and with 250 ms it gives False.
        Return TimeSpanMath.Compute(elapsed, TimeSpanMath.TotalMillisecondsSlot) < 200
    End Function

    ''' <summary>
    ''' The factor scales the base speed of 1.5, so the default 1 plays at 1.5 and a factor of 2
    ''' plays at 3.0. The same factor is passed to dragForceF on Actor before Handle is released.
    ''' </summary>
    Public Sub PlayScaledAnimation(Optional ByVal factor As Double = 1)
        AnimationPlayer.sayFromPed(DirectCast(Me.Anchor, Ped), DirectCast(Me.AnimDict, String), DirectCast(Me.AnimName, String), 1.5 * factor, AnimationPlayer.FromPed)
        AnimationPlayer.sayFromPed(DirectCast(Me.Anchor, Ped), DirectCast(Me.AnimClipDict, String), DirectCast(Me.AnimClip, String), 1.5 * factor, AnimationPlayer.FromPed)
        FrameDelay.dragForceF(Me.Actor, factor, FrameDelay.dragFTypeAudio)
        JobRunner.Run(Me.Handle, JobRunner.ReleaseHandle)
    End Sub

    Public Sub UpdateState()
        Try
            ' If the target is gone, the carrier is released and dropped. Otherwise, the carrier's
            ' held entity is unfrozen when it exists and is frozen.
            If Me.Carrier IsNot Nothing Then
                If Not EntityChecks.Check(DirectCast(Me.Target, Entity), EntityChecks.ExistsCheck) Then
                    AlertSystem.Raise(Me.Carrier, False, AlertSystem.Release)
                    Me.Carrier = Nothing
                ElseIf EntityChecks.Check(DirectCast(DirectCast(Me.Carrier, Global.Game.Animation.EntityHolder).HeldEntity, Entity), EntityChecks.ExistsCheck) Then
                    If ObjectChecks.Check(DirectCast(Me.Carrier, Global.Game.Animation.EntityHolder).HeldEntity, ObjectChecks.IsFrozen) Then
                        AnimationControl.SetFlag(DirectCast(Me.Carrier, Global.Game.Animation.EntityHolder).HeldEntity, False, AnimationControl.Frozen)
                    End If
                End If
            End If
            ' Prepare runs on every call, before the target is checked.
            JobRunner.Run(Me, JobRunner.Prepare)

            ' A missing target releases and forgets the held entity and then carries on. A present
            ' target whose ScriptInvoker2 prepare returns False ends the update here, skipping all
            ' the steps below.
            If Not EntityChecks.Check(DirectCast(Me.Target, Entity), EntityChecks.ExistsCheck) Then
                If EntityChecks.Check(DirectCast(Me._heldEntity, Entity), EntityChecks.ExistsCheck) Then
                    MessageSender.Send(Me._heldEntity, MessageSender.Release)
                End If
                Me._heldEntity = Nothing
            ElseIf Not ScriptInvoker2.Invoke(Me, False, ScriptInvoker2.Prepare) Then
                Return
            End If

            ' While linked, the anchor follows the player's current character and is re-resolved
            ' on every update.
            If Me._isLinked Then
                Me.Anchor = ModelLookup.Resolve(GameWorld.Read(GameWorld.Player), ModelLookup.Character)
            End If
            ' An active anchor gets a full clear, a halt and a job release, but the update still
            ' continues through the setup steps afterwards.
            If ActionCheck.Check(Me.Anchor, ActionCheck.IsActive) Then
                Cleaner.Clear(Me, True, True, True, False, False, Cleaner.Everything)
                JobRunner.Run(Me, JobRunner.Halt)
                JobRunner.Run(Me, JobRunner.ReleaseJob)
            End If

            If Me.IsSwitching Then
                ' Switching ends when the target is missing or is not dead, so it only persists
                ' while a dead target exists.
                If Not EntityChecks.Check(DirectCast(Me.Target, Entity), EntityChecks.ExistsCheck) OrElse Not EntityChecks.Check(DirectCast(Me.Target, Entity), EntityChecks.IsDead) Then
                    Me.IsSwitching = False
                End If
            End If

            If Not Me._isQueued Then
                ControllerSetup.Apply(Me, ControllerSetup.Begin)
                ' The actor's grab-active state is copied onto the handle before HandleSetup and
                ' ActorSetup run.
                DirectCast(Me.Handle, GrabController2).IsAnimating = DirectCast(Me.Actor, GrabAnimator).IsGrabActive
                ControllerSetup.Apply(Me.Handle, ControllerSetup.HandleSetup)
                ControllerSetup.Apply(Me.Actor, ControllerSetup.ActorSetup)
            Else
                Me._isQueued = False
                PedQuery.Query(Me, PedQuery.Reset)
            End If
            ' Pose, PropSetup and Finish run on both the queued and the unqueued paths.
            ControllerSetup.Apply(Me, ControllerSetup.Pose)
            ControllerSetup.Apply(Me, ControllerSetup.PropSetup)
            ControllerSetup.Apply(Me, ControllerSetup.Finish)

            If PedQuery.Query(Me.Anchor, PedQuery.NeedsCleanup) Then
                Cleaner.Clear(Me, True, True, True, False, False, Cleaner.Everything)
            End If

            ' The held entity is left unfrozen with its binding cleared to 0, while the target and
            ' the grabbed entity are frozen in place.
            If EntityChecks.Check(DirectCast(Me._heldEntity, Entity), EntityChecks.ExistsCheck) AndAlso ObjectChecks.Check(Me._heldEntity, ObjectChecks.IsFrozen) Then
                AnimationControl.SetFlag(Me._heldEntity, False, AnimationControl.Frozen)
                HotkeyBinder.Bind(Me._heldEntity, 0, HotkeyBinder.Clear)
            End If
            If EntityChecks.Check(DirectCast(Me.Target, Entity), EntityChecks.ExistsCheck) AndAlso Not ObjectChecks.Check(Me.Target, ObjectChecks.IsFrozen) Then
                AnimationControl.SetFlag(Me.Target, True, AnimationControl.Frozen)
            End If
            ' TargetLookup.Find is called up to three times here, once for each check and once for
            ' the freeze.
            If EntityChecks.Check(TargetLookup.Find(Me, TargetLookup.Grabbed), EntityChecks.ExistsCheck) AndAlso Not ObjectChecks.Check(TargetLookup.Find(Me, TargetLookup.Grabbed), ObjectChecks.IsFrozen) Then
                AnimationControl.SetFlag(TargetLookup.Find(Me, TargetLookup.Grabbed), True, AnimationControl.Frozen)
            End If
        Catch ex As Exception
            ' Each cleanup step has its own Try, so a failing release does not skip the clear.
            ' Nulling Target sends the next update down the missing-target branch.
            Try
                JobRunner.Run(Me, JobRunner.ReleaseJob)
            Catch ex2 As Exception
            End Try
            Try
                Cleaner.Clear(Me, True, True, True, False, False, Cleaner.Everything)
            Catch ex3 As Exception
            End Try
            Me.Target = Nothing
        End Try
    End Sub

    Public Function IsIdle() As Boolean
        If Not EntityChecks.Check(DirectCast(Me.Target, Entity), EntityChecks.ExistsCheck) Then
            ' Idle requires both a missing target and State 0, so an existing target gives False
            ' whatever State holds.
            Return Me.State = 0
        End If
        Return False
    End Function

    Public Function TryResolveTarget() As Boolean
        Dim candidate As Model
        Try
            ' A busy controller is rejected before the target is looked at.
            If PedQuery.Query(Me, PedQuery.IsBusy) Then
                Return False
            End If
            ' A dead target is accepted before any model checks.
            If EntityChecks.Check(DirectCast(Me.Target, Entity), EntityChecks.IsDead) Then
                Return True
            End If
            ' The model is reloaded before each of the three group checks, and the first group
            ' that matches returns True.
            candidate = ModelLoader2.Load(Me.Target, ModelLoader2.Model)
            If ModelFilter.Matches(candidate, ModelFilter.FirstGroup) Then
                Return True
            End If
            candidate = ModelLoader2.Load(Me.Target, ModelLoader2.Model)
            If ModelFilter.Matches(candidate, ModelFilter.SecondGroup) Then
                Return True
            End If
            candidate = ModelLoader2.Load(Me.Target, ModelLoader2.Model)
            Return ModelFilter.Matches(candidate, ModelFilter.ThirdGroup)
        Catch ex As Exception
            ' Any exception while checking counts as no valid target.
            Return False
        End Try
    End Function
End Class

End Namespace
