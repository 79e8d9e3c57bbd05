' Holds the per-character state for PedBehaviorScript in the nested PedContext class: a long run
' of fields, plus a few properties and methods that read or change them. The read-only properties
' give named views of that state, such as current action, idle, attacking, grabbing, throwing and
' special attack. _primaryEntity and _probeEntity work as a pair. ApplyFormation attaches the
' probe to the target's head bone and, once that holds, attaches the primary entity to the probe
' and sets _blockingFlag; ReleaseProp clears the flag and calls a native on both entities.
' SetSpecialAttack and UpdateTarget both check the ActionRunner lock first: while it is on, a new
' special attack goes to the pending slot and a target change is ignored.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext
            ''' <summary>
            ''' Settings object. ApplyFormation casts it to PedSettings to read attach offsets and
            ''' angles, and UpdateIdle hands it unchanged to ControlUtil.Run, so it must hold a
            ''' PedSettings whenever ApplyFormation runs.
            ''' </summary>
            Public Config As Object
            Public _followTarget As Object
            Public Handle As Object
            ''' <summary>
            ''' Host of the head bone in ApplyFormation, and the one entity IsValidTarget still
            ''' accepts when the Companion check matches.
            ''' </summary>
            Public Target As Object
            Public IsActive As Boolean
            ''' <summary>
            ''' Value that SpecialAttack and ActiveSpecialAttack report. SetSpecialAttack writes it
            ''' directly only when the lock check fails and IsEnabled is False.
            ''' </summary>
            Private _activeSpecialAttack As TSpecialAttack
            ''' <summary>
            ''' Receives the converted value from SetSpecialAttack whenever a direct write is
            ''' blocked. Nothing here moves it into _activeSpecialAttack, so a blocked change stays
            ''' invisible to SpecialAttack until other code does.
            ''' </summary>
            Private _pendingSpecialAttack As TSpecialAttack
            Public Attachment As Object
            Public IsPaused As Boolean
            Public Progress As Double
            Public Duration As Double
            Public IsVisible As Boolean
            Public IsMoving As Boolean
            Public IsWaiting As Boolean
            Public IsArmed As Boolean
            Public IsInvincible As Boolean
            Public IsHolding As Boolean
            Public Angle As Double
            Public Pitch As Double
            Public Speed As Double
            Public Distance As Double
            Public Roll As Double
            Public Offset As Double
            Public Increment As Double
            ''' <summary>
            ''' First entity of the attached pair. ApplyFormation moves it each call after attaching
            ''' it to _probeEntity; UpdateGuardPosition and ReleaseProp act on it alongside the
            ''' probe.
            ''' </summary>
            Public _primaryEntity As Object
            ''' <summary>
            ''' Entity that ApplyFormation attaches to the target's head bone; the primary entity is
            ''' then attached to it, so the probe sits between the target and the primary.
            ''' </summary>
            Private _probeEntity As Object
            ''' <summary>
            ''' True once ApplyFormation has run its one-time attach sequence. It is redone when
            ''' this is False or the primary is no longer attached to the probe; ReleaseProp resets
            ''' it so its native calls happen once per attach cycle.
            ''' </summary>
            Private _blockingFlag As Boolean
            ''' <summary>
            ''' Ped that UpdateTarget gives follow tasks to through FollowTasks.Assign when the Data
            ''' check passes.
            ''' </summary>
            Private Owner As Object
            ''' <summary>
            ''' Grab controller. UpdateTarget either assigns a follow task or releases the grab
            ''' through it, depending on ActionCheck's DataCheck.
            ''' </summary>
            Public Data As Grabbing.GrabController
            Private _attackTask As Object
            ''' <summary>
            ''' Declared without New, so it is Nothing until assigned; TrackEntity calls Contains on
            ''' it and needs it assigned first.
            ''' </summary>
            Private _trackedEntities As List(Of Entity)
            Public IsArmed2 As Boolean
            Public IsFalling As Boolean
            Public IsLanded As Boolean
            Private _count As Integer
            Private Handle2 As Object
            ''' <summary>
            ''' Entity that IsValidTarget passes to EntityFilter.Match with TargetCheck; when that
            ''' match fails, any existing entity counts as a valid target.
            ''' </summary>
            Public Companion As Object
            Public IsTracking As Boolean
            ''' <summary>
            ''' Shared, so one value serves every PedContext instance rather than each character.
            ''' </summary>
            Private Shared _defaultOffset As Vector3
            Private Shared _defaultRotation As Vector3
            Private _lastCheckTime As DateTime
            Private _lastMove As DateTime
            Public MaxSpeed As Double
            Private Distance2 As Double
            Private LastCheckTime As DateTime
            Private _retries As Integer
            Private _lastAttempt As DateTime
            Public IsHovering As Boolean
            Public IsLanding As Boolean
            Public IsFinished As Boolean
            Public IsReady As Boolean
            Public _startTime As DateTime
            Public _isReady As Boolean
            Private IsGrounded As Boolean
            Private _lastPosition As Vector3
            Private _lastPositionTime As DateTime
            Private _startPosition As Vector3
            Private _trackedHandles As List(Of Integer)
            Private _lastScan As DateTime
            Private _trackedEntries As List(Of PedRecord)
            Private ReferenceTime As DateTime
            Public Distance3 As Double
            Public StartTime As DateTime
            Public LastUpdate As DateTime
            Private _isWaiting As Boolean
            Public WaitStart As DateTime
            Private _stage As Integer
            ''' <summary>
            ''' IsThrowing reports True for as long as this refers to an existing entity.
            ''' </summary>
            Private Target2 As Object
            Private Intensity As Double
            Private Damage As Double
            Public Victim As Object
            Public Attacker As Object
            Private _isHit As Boolean
            Public IsStaggered As Boolean
            Public StaggerTime As DateTime
            Private IsCleanupPending As Boolean
            Private BasePosition As Vector3
            Private Position As Vector3
            Private [Handles] As List(Of Integer)
            Private StartTime2 As DateTime
            Private IsRunning As Boolean
            Private EndTime As DateTime
            Private Intensity2 As Double
            Private Deadline As DateTime
            Public IsActive2 As Boolean
            Public Offset2 As Vector3
            Public TargetPosition As Vector3
            Friend Velocity As Vector3
            Private StartTime3 As DateTime
            Private LastCheck As DateTime
            Private IsEngineStalled As Boolean
            Private IsBlocked As Boolean
            Private IsEngaged As Boolean
            Private IsAlerted As Boolean
            Private Level As Byte
            ''' <summary>
            ''' IsIdle is simply its negation, so anything that sets this ends the idle state.
            ''' </summary>
            Private IsCombatActive As Boolean
            Private IsFlagged As Boolean
            Private IsCancelled As Boolean
            Private IsBlocking As Boolean
            Private IsArmed3 As Boolean
            Private IsDescending As Boolean
            Private Priority As Integer
            Private IsGrounded2 As Boolean
            Public IsAutopilot As Boolean
            Private _isMatched As Boolean
            Private _blendOut As Double
            Private BlendSpeed As Double
            Private Offset3 As Vector3
            Private LastStrikeTime As DateTime
            Private _handleList As List(Of Integer)
            Private _lastSweep As DateTime
            Private Intensity3 As Double
            Private Distance4 As Double
            Private Scale As Double
            Private _primaryEffect As Object
            Private _secondaryEffect As Object
            Private _textTime As DateTime
            Private _textShown As Boolean
            Private SecondaryText As Object
            Private PrimaryText As Object
            Private _startRatio As Double
            Private _endRatio As Double
            Private Speed2 As Double
            Private SpeedThreshold As Double
            Private MinRate As Double
            Private [Step] As Double
            Private Direction As Double
            Private Intensity4 As Double
            Private HasStarted As Boolean
            Private Attempts As Integer
            Private BeginTime As DateTime
            Public Scale2 As Double
            Public Drift As Double
            Public BaseHeight As Double
            Private _amplitude As Double
            Private _offset As Double
            Private Accumulator As Double
            Private ReferenceTime2 As DateTime
            Private IsHitLocked As Boolean
            Private NextCheckTime As DateTime
            Private EntityRef As Object
            Private LastTick As DateTime
            Friend IsStunned As Boolean
            Private IsStarted As Boolean
            Private StartTime4 As DateTime
            Private Anchor As Object
            Private Phase As Byte
            Private LastCheck2 As DateTime
            Private LastUpdate2 As DateTime
            Private Anchor2 As Object
            Private Entries As List(Of StateBase)
            Private ActiveActions As List(Of StateBase)
            Private HasWarned As Boolean
            Private RetryCount As Integer
            Public IsBlended As Boolean
            Public IsFinished2 As Boolean
            Public ClimbRate As Double
            Private HoverRate As Double
            Public DescentRate As Double
            Public HeightAboveGround As Double
            Public LastPitchChangeTime As DateTime
            Public LastRollChangeTime As DateTime
            Public LastYawChangeTime As DateTime
            Public LastStallCheckTime As DateTime
            Public LastGearChangeTime As DateTime
            Public LastAltitudeChangeTime As DateTime
            Public Rotation As Vector3
            Private _rotationTarget As Vector3
            Public AngularVelocity As Vector3
            Public LastRotationTime As DateTime
            Public IsFrozen As Boolean
            Public IsAlerted2 As Boolean
            Public CanFlee As Boolean
            Public CanWander As Boolean
            Public IsGearSettled As Boolean
            Public IsAlerted3 As Boolean
            Public ForcedState As TForcedFlightState
            Private IsApplied As Boolean
            Private IsActive3 As Boolean
            Private LastTick2 As DateTime
            Private Handles2 As List(Of Integer)
            Private Scale3 As Double
            Private _lastPulse As DateTime
            Private _pulseOn As Boolean
            Private StartTime5 As DateTime
            Private Engaged As Boolean
            Private LastCheck3 As DateTime
            Private IsAlert As Boolean
            Private Height As Double
            Private AnimDict As Object
            Private AnimDict2 As Object
            Private Threshold As Double
            Private _lastFlash As DateTime
            Private _flashCount As Byte
            Private MaxHeight As Double
            Private Radius As Double
            Private CooldownStart As DateTime
            Private LastCheck4 As DateTime
            Private IsBraking As Boolean
            Private Position2 As Vector3
            Private IsLocked As Boolean
            Private Timestamp As DateTime
            Private State As Byte
            Private StartTime6 As DateTime
            Private Threshold2 As Short
            Private Intensity5 As Double
            Public IsDisabled As Boolean
            Private _previousVelocity As Vector3
            Private _acceleration As Vector3
            Private CurrentVelocity As Vector3
            Public TargetVelocity As Vector3
            Public IsAutoLevel As Boolean
            Public IsCalm As Boolean
            Public IsLeveling As Boolean
            Private _pitchTarget As Double
            Private _rollTarget As Double
            Private _yawTarget As Double
            Private LevelingSpeed As Double
            Private LastLevelTime As DateTime
            Private _levelAmount As Double
            Private TargetPosition2 As Vector3
            Private _approachPoint As Vector3
            Private NextCheck As DateTime
            Private _approachSpeed As Double
            Private _approachDistance As Double
            Private _approachTime As DateTime
            Private LandingStep As Short
            Private _stepSize As Double
            Private _tolerance As Double
            Private _lowerBound As Double
            Private _startClip As Object
            Private _startDict As Object
            Private _blendStart As Double
            Private _blendInTime As Double
            Private _elapsed As Double
            Private _targetPhase As Double
            Private _holdWeight As Double
            Private _rateName As Object
            Private _animDict As Object
            Private _animName As Object
            Private _direction As Short
            Private _poseWeight As Double
            Private _poseIndex As Byte
            Private _exitClip As Object
            Private _exitDict As Object
            Private TargetSpeed As Integer
            Private IsNoseDown As Boolean
            Private IsRollingBack As Boolean
            Private _lastCheckTime2 As DateTime
            Private _animPlaying As Boolean
            Private _limit As Double
            Private _startTime2 As DateTime
            Private _isFlightLocked As Boolean
            Private Cooldown As Double
            Private _isCompleted As Boolean
            Private _isDetached As Boolean
            Public CachedEntity As Object
            Public BasePosition2 As Vector3
            Public IsAttached As Boolean
            Private IsHeliMode As Boolean
            Public StartTime7 As DateTime
            Private _intensity As Double
            ''' <summary>
            ''' While True, SetSpecialAttack routes new values to _pendingSpecialAttack even when
            ''' the lock check fails.
            ''' </summary>
            Public IsEnabled As Boolean
            Public LastHitTime As DateTime
            Private _damageScale As Double
            Public Destination As Vector3
            Private AnimName As Object
            Private AnimDictionary As Object
            Private ElapsedTime As Double
            Private IsAnimating As Boolean
            Private _animStart As DateTime
            Friend IsDone As Boolean
            Private _doneTime As DateTime
            Private _groundPoint As Vector3
            Private _groundHeight As Double
            Private _groundCheck As DateTime
            Private IsGrounded3 As Boolean
            Private _holdStart As DateTime
            Private _holdEnd As DateTime
            Private _bankTime As DateTime
            Private IsHeld As Boolean
            Private BankKey As Object
            Private Beacons As List(Of Beacon)
            Public VisionMode As TVisionMode
            Private IsToggled As Boolean
            Private TrackedEntities As List(Of Entity)
            Private IgnoredEntities As List(Of Entity)
            Public Handle3 As Object
            Friend _prop As Object
            Private _propAngle As Double
            Private _propHeight As Double
            ''' <summary>
            ''' Fallback for CurrentAction, used only when LastAnchor is Nothing.
            ''' </summary>
            Private Candidate As Object
            Private _bootSlot As Object
            Private _gloveSlot As Object
            Public _jacketSlot As Object
            Private _shirtSlot As Object
            Private _groundPunchEffect As Object
            Private _vestSlot As Object
            Private _maskSlot As Object
            Private _glassesSlot As Object
            Private _groundEffect As Object
            Private ValveKey As Object
            Private _keyB As Object
            Private _necklaceSlot As Object
            Private _beltSlot As Object
            ''' <summary>
            ''' First alert source UpdateTarget checks; when its ZoneCheck passes, only this alert
            ''' is cleared on that call.
            ''' </summary>
            Private ZoneKey As Object
            ''' <summary>
            ''' Second alert source in UpdateTarget, cleared only when the zone check fails and the
            ''' MapCheck passes.
            ''' </summary>
            Public MapKey As Object
            Private _lastCheck As DateTime
            Public LastSeen As DateTime
            Public Candidates As List(Of StateBase)
            Private _isOwned As Boolean
            Private IsRunning2 As Boolean
            ''' <summary>
            ''' Preferred source for CurrentAction; when it is set, Candidate is ignored.
            ''' </summary>
            Private LastAnchor As Object
            Private SecondaryHandle As Object
            Public Assignments As List(Of ActionQueueEntry)
            Private _lastUpdate As DateTime
            Private _lastCheck2 As DateTime
            Private _isInitialized As Boolean
            Private KnockedDown As Boolean
            Public Snapshot As List(Of ActionQueueEntry)
            Private _knockedEntities As List(Of Entity)
            Private Targets As List(Of StateBase)
            Private _activeEntries As List(Of StateBase)
            Private ResetActions As List(Of StateBase)
            Private ExitActions As List(Of StateBase)
            Private AllTargets As List(Of StateBase)
            Private _lastCheckTime3 As DateTime
            Private _marker As Object
            Private _markerTime As DateTime
            Private _phase As Byte
            Private _startTime3 As DateTime
            Private _hitCount As Integer
            Private _ragdollTriggered As Boolean
            Private _damage As Double
            Private Counter As Byte
            Private LastMode As Byte
            Private HasTarget As Boolean
            Private StartTime8 As DateTime
            Private HasTimer As Boolean
            Private Height2 As Double
            Private AnimDict3 As Object
            Private AnimDictionary2 As Object
            Private Blend As Double
            Private TargetBlend As Double
            Private Intensity6 As Double
            Public IsSheltered As Boolean
            Public Deadline2 As DateTime
            Private Phase2 As Integer
            ''' <summary>
            ''' Backs IsAttacking directly.
            ''' </summary>
            Private IsAiming As Boolean
            Private AimPoint As Vector3
            Private Timestamp2 As DateTime
            Private Stage As Byte
            Private Fired As Byte
            Private LastUpdate3 As DateTime
            Private LastSwitch As DateTime
            Private Offset4 As Vector3
            Private Queued As Boolean

            ' Fields the constructor (25) and the per-tick work (28-30) use under these names.
            Private _specialAttackTarget As Object
            Public FollowDistance As Double
            Public FieldOfView As Double
            Public AllowMove As Boolean
            Public AllowAttack As Boolean
            Public AllowRun As Boolean
            Public AllowJump As Boolean
            Public DamageScale As Double
            Public DistanceScale As Double
            Private _isLocked As Boolean
            Public MaxHealth As Integer
            Public CrowdMember As Object
            Private _isRegistered As Boolean
            Private _tickCount As Integer
            Private _isClearing As Boolean
            Private _canReset As Boolean
            Private _lastVelocity As Vector3
            Private _moveCount As Integer
            Public Watcher As Object
            Private _isWatching As Boolean
            Private _isWatched As Boolean
            Public BlendTarget As Double
            Private _effectHandles As List(Of Integer)
            Private _hasText As Boolean
            Public ClimbStart As Vector3
            Public ClimbEnd As Vector3
            Public ClimbTarget As Vector3
            Private _isScaled As Boolean
            Public LevelTarget As Vector3
            Public LevelingLimit As Double
            Public LandingPoint As Vector3
            Private _landingStart As Double
            Private _landingEnd As Double
            Private _yaw As Double
            Private _poseClip As Object
            Private _poseDict As Object
            Private _animOrigin As Vector3
            Private _animProgress As Double
            Private _reachMin As Double
            Private _reachMax As Double
            Private _nearbyEntities As List(Of Entity)
            Private _currentTarget As Object
            Public Alpha As Byte
            Private _lockTime As DateTime
            Private _lockPosition As Vector3
            Private IsResetPending As Boolean
            Friend ResetTime As DateTime
            Private LastValue As Integer
            Private HitFlag As Boolean
            Public ActiveEffect As Object
            Public EffectStartTime As DateTime
            ''' <summary>
            ''' Created at declaration, so a new instance starts with an empty list instead of
            ''' Nothing.
            ''' </summary>
            Public Entities As New List(Of Entity)
            Private LastNativeCall As DateTime
            Private IsStumbling As Boolean
            Private IsSpeaking As Boolean
            Public PushPending As Boolean
            Public HasAimHit As Boolean
            Public IsDowned As Boolean
            Public EntityHandle As Object
            Public SettingsChanged As Boolean
            ' The character's settings table (PedTracking Entity2): its menu is drawn each tick (30),
            ' the grab and movement menu choices write its items (13), PedSettings stores into it (94).
            Public ban As Object
            Public ChangedAt As DateTime

            ' Readable names that the HUD and the target finder (14, 15) use for the state above.
            Public ReadOnly Property CurrentAction As StateBase
                Get
                    ' If returns LastAnchor unless it is Nothing, then Candidate. With LastAnchor
                    ' Nothing and Candidate holding a state, that state is returned; with both
                    ' Nothing, the result is Nothing. CType throws if the chosen object is not a
                    ' StateBase.
                    Return CType(If(LastAnchor, Candidate), StateBase)
                End Get
            End Property

            Public ReadOnly Property IsIdle As Boolean
                Get
                    Return Not IsCombatActive
                End Get
            End Property

            Public ReadOnly Property IsAttacking As Boolean
                Get
                    Return IsAiming
                End Get
            End Property

            ''' <summary>
            ''' Recomputed through IsGrabActive on every read rather than cached in a field.
            ''' </summary>
            Public ReadOnly Property IsGrabbing As Boolean
                Get
                    Return IsGrabActive()
                End Get
            End Property

            Public ReadOnly Property IsThrowing As Boolean
                Get
                    ' The cast is passed to the static Entity.Exists, so the result follows
                    ' whether Target2 still names a live entity at the time of the read.
                    Return Entity.Exists(CType(Target2, Entity))
                End Get
            End Property

            ''' <summary>
            ''' Reports only the applied attack, never one waiting in _pendingSpecialAttack.
            ''' </summary>
            Public ReadOnly Property SpecialAttack As TSpecialAttack
                Get
                    Return _activeSpecialAttack
                End Get
            End Property

            Public Function IsFriendly(other As Entity) As Boolean
                ' Exact inverse of IsValidTarget. An entity that no longer exists counts as
                ' friendly, and so does any existing entity other than Target once the Companion
                ' check matches.
                Return Not IsValidTarget(other)
            End Function

            Public Sub UpdateIdle()
                ' All idle work goes through ControlUtil.Run with the settings object; this method
                ' adds no checks of its own.
                ControlUtil.Run(Config, ControlUtil.ConfigCall)
            End Sub

            ''' <summary>
            ''' Handles both entities of the pair the same way. Each is skipped when it does not
            ''' exist. Its toggle is switched off only while it is attached, but HotkeyBinder.Set
            ''' with 0 runs for every existing entity whether attached or not.
            ''' </summary>
            Friend Sub UpdateGuardPosition()
                If EntityChecker.Check(_primaryEntity, EntityChecker.ExistsCall) Then
                    If ObjectChecks.Check(_primaryEntity, ObjectChecks.AttachedCall) Then
                        AnimationControl.Toggle(_primaryEntity, False, AnimationControl.PrimaryToggle)
                    End If
                    HotkeyBinder.Set(_primaryEntity, 0, HotkeyBinder.SetCall)
                End If
                If EntityChecker.Check(_probeEntity, EntityChecker.ExistsCall) Then
                    If ObjectChecks.Check(_probeEntity, ObjectChecks.AttachedCall) Then
                        AnimationControl.Toggle(_probeEntity, False, AnimationControl.PrimaryToggle)
                    End If
                    HotkeyBinder.Set(_probeEntity, 0, HotkeyBinder.SetCall)
                End If
            End Sub

            ''' <summary>
            ''' useAlternate selects which PedSettings values give the probe's attach offset. The
            ''' primary entity is moved toward location only after the probe is confirmed attached
            ''' to Target, so a failed attach leaves the primary where it was.
            ''' </summary>
            Private Sub ApplyFormation(location As Vector3, useAlternate As Boolean)
                ' The whole sequence is gated on this context passing the ready check; otherwise
                ' the call does nothing, not even the toggles below.
                If ActionRunner.Test(Me, ActionRunner.ReadyCheck) Then
                    ' Switches off the secondary toggle on either entity that reports busy before
                    ' reattaching, so the head attach starts from a known state.
                    If ActionRunner.Test(_primaryEntity, ActionRunner.BusyCheck) Then
                        AnimationControl.Toggle(_primaryEntity, False, AnimationControl.SecondaryToggle)
                    End If
                    If ActionRunner.Test(_probeEntity, ActionRunner.BusyCheck) Then
                        AnimationControl.Toggle(_probeEntity, False, AnimationControl.SecondaryToggle)
                    End If
                    If Not useAlternate Then
                        ' Default offset is (ThrustDirection.Z, ThrustDirection.Y, Heading). For
                        ' ThrustDirection (1, 2, 3) and Heading 90 that gives (3, 2, 90), with the
                        ' fixed rotation (65, 0, 45) in both branches.
                        AttachControl.AttachToBone(_probeEntity, Target, BoneIndexer.GetBoneIndex(Target, Bone.SKEL_Head, BoneIndexer.BoneIndexCall), New Vector3(CType(Config, PedSettings).ThrustDirection.Z, CType(Config, PedSettings).ThrustDirection.Y, CSng(CType(Config, PedSettings).Heading)), New Vector3(65.0F, 0.0F, 45.0F), AttachControl.AttachCall)
                    Else
                        ' Alternate offset uses TargetPosition.Z, TargetPosition.Y and TiltAngle
                        ' in the same component order, so TargetPosition (4, 5, 6) with TiltAngle
                        ' 10 gives (6, 5, 10).
                        AttachControl.AttachToBone(_probeEntity, Target, BoneIndexer.GetBoneIndex(Target, Bone.SKEL_Head, BoneIndexer.BoneIndexCall), New Vector3(CType(Config, PedSettings).TargetPosition.Z, CType(Config, PedSettings).TargetPosition.Y, CSng(CType(Config, PedSettings).TiltAngle)), New Vector3(65.0F, 0.0F, 45.0F), AttachControl.AttachCall)
                    End If
                    ' Continues only when the probe really ended up attached to Target; without
                    ' this the primary would be chained to a probe hanging free.
                    If EntityFilter.Match(_probeEntity, Target, EntityFilter.AttachedCheck) Then
                        ' Runs the attach sequence on the first call (flag False) or when the
                        ' primary has come off the probe, and skips it while the chain is intact,
                        ' so steady calls only move the primary.
                        If Not _blockingFlag OrElse Not EntityFilter.Match(_primaryEntity, _probeEntity, EntityFilter.AttachedCheck) Then
                            ' Set before the sequence so ReleaseProp knows there is a pair to
                            ' undo, even though the steps below do not report success.
                            _blockingFlag = True
                            AnimationControl.Toggle(_probeEntity, False, AnimationControl.SecondaryToggle)
                            AnimationControl.Toggle(_primaryEntity, False, AnimationControl.SecondaryToggle)
                            ' Cleans the primary before its collisions are changed and it is
                            ' attached to the probe.
                            EntityCleanup.Clean(_primaryEntity, EntityCleanup.CleanCall)
                            ' Collision is set for all three pairings: probe and target, primary
                            ' and target, probe and primary.
                            CollisionControl.SetNoCollision(_probeEntity, Target, False, CollisionControl.NoCollisionCall)
                            CollisionControl.SetNoCollision(_primaryEntity, Target, False, CollisionControl.NoCollisionCall)
                            CollisionControl.SetNoCollision(_probeEntity, _primaryEntity, False, CollisionControl.NoCollisionCall)
                            ' Attaches the primary to the probe with three vectors from
                            ' VectorFactory.Create and the remaining arguments at False or 0.
                            PhysicsAttach.Attach(_primaryEntity, _probeEntity, 0, 0, VectorFactory.Create(VectorFactory.CreateCall), VectorFactory.Create(VectorFactory.CreateCall), VectorFactory.Create(VectorFactory.CreateCall), False, 0.0, False, False, False, 0, PhysicsAttach.AttachCall)
                            ' Leaves the primary in a fixed state while it hangs from the probe.
                            EntityStateSetter.SetState(_primaryEntity, False, True, EntityStateSetter.StateCall)
                        End If
                        ' Runs on every call that passes the attach check, not just the first, so
                        ' the primary keeps following location.
                        EntityActions.Move(_primaryEntity, NativeLerp.Blend(location, 0.0, NativeLerp.BlendCall), EntityActions.MoveCall)
                        ' Same ControlUtil context call that ReleaseProp makes first, so both
                        ' paths run it for this context.
                        ControlUtil.Run(Me, ControlUtil.ContextCall)
                    End If
                End If
            End Sub

            Friend Sub ReleaseProp()
                ' Runs on every release, even when no pair was attached.
                ControlUtil.Run(Me, ControlUtil.ContextCall)
                ' Cleared before the native calls, so a second ReleaseProp without a new
                ' ApplyFormation does not repeat them.
                If _blockingFlag Then
                    _blockingFlag = False
                    ' Same native hash, called once for the primary and once for the probe, each
                    ' passed as an argument through PropAccess.
                    NativeInvoker.Call(CType(&HB8FEAEEBCC127425UL, Hash), New InputArgument() {PropAccess.ToArgument(_primaryEntity, PropAccess.ArgumentCall)}, NativeInvoker.CallTarget)
                    NativeInvoker.Call(CType(&HB8FEAEEBCC127425UL, Hash), New InputArgument() {PropAccess.ToArgument(_probeEntity, PropAccess.ArgumentCall)}, NativeInvoker.CallTarget)
                End If
            End Sub

            ''' <summary>
            ''' Same value as the SpecialAttack property, returned as Object for callers that use
            ''' the untyped form.
            ''' </summary>
            Public Function ActiveSpecialAttack() As Object
                Return _activeSpecialAttack
            End Function

            Public Sub SetSpecialAttack(value As Object)
                ' Direct write only when the lock check fails and IsEnabled is False. For example,
                ' lock off and IsEnabled True sends the value to the pending slot, and so does
                ' lock on with IsEnabled False. Both paths convert the value through
                ' ValueConverter before the cast to TSpecialAttack.
                If Not ActionRunner.Test(Me, ActionRunner.LockCheck) AndAlso Not IsEnabled Then
                    _activeSpecialAttack = CType(ValueConverter.Convert(value, ValueConverter.ConvertCall), TSpecialAttack)
                Else
                    _pendingSpecialAttack = CType(ValueConverter.Convert(value, ValueConverter.ConvertCall), TSpecialAttack)
                End If
            End Sub

            ''' <summary>
            ''' The target change is ignored completely while the lock check passes or while
            ''' newTarget matches CachedModelRef under SameCheck. Otherwise exactly one branch runs,
            ''' in priority order: clear the zone alert, clear the map alert, assign a follow task,
            ''' or release the grab.
            ''' </summary>
            Public Sub UpdateTarget(newTarget As Entity, keepFollowing As Boolean)
                If Not ActionRunner.Test(Me, ActionRunner.LockCheck) Then
                    If Not EntityFilter.Match(CachedModelRef, newTarget, EntityFilter.SameCheck) Then
                        ' A zone alert takes precedence; on that call neither the map alert nor
                        ' the grab or follow handling is touched, so reaching the follow branch
                        ' can take more than one call.
                        If ActionRunner.Test(ZoneKey, ActionRunner.ZoneCheck) Then
                            AlertSystem.SetAlert(ZoneKey, False, AlertSystem.ZoneAlert)
                        ElseIf ActionCheck.Check(MapKey, ActionCheck.MapCheck) Then
                            AlertSystem.SetAlert(MapKey, False, AlertSystem.MapAlert)
                        ElseIf ActionCheck.Check(Data, ActionCheck.DataCheck) Then
                            ' Owner is given newTarget to follow, and keepFollowing is passed
                            ' straight through; this is the only branch that uses either argument.
                            FollowTasks.Assign(Owner, newTarget, keepFollowing, FollowTasks.AssignCall)
                        Else
                            ' Last case, reached when no alert is active and the Data check fails.
                            ' The fourth argument is the inverse of HandleCheck on the grab
                            ' controller's Handle, so a handle that fails that check releases with
                            ' True there.
                            GrabActions.Release(Data, False, True, Not ActionRunner.Test(CType(Data, Grabbing.GrabController).Handle, ActionRunner.HandleCheck), False, False, GrabActions.ReleaseCall)
                        End If
                    End If
                End If
            End Sub

            Public Sub TrackEntity(item As Entity)
                ' Contains compares by the list's default equality, so adding the same entity
                ' again leaves one entry; order of first addition is kept.
                If Not _trackedEntities.Contains(item) Then
                    _trackedEntities.Add(item)
                End If
            End Sub

            ''' <summary>
            ''' Decides in order: a nonexistent entity is never valid; an existing one is valid
            ''' whenever the Companion TargetCheck does not match it; when it does match, only
            ''' Target itself stays valid. So with a matching Companion check, Target returns True
            ''' and any other entity returns False.
            ''' </summary>
            Public Function IsValidTarget(other As Entity) As Boolean
                If Not EntityChecker.Check(other, EntityChecker.ExistsCall) Then
                    Return False
                ElseIf Not EntityFilter.Match(Companion, other, EntityFilter.TargetCheck) Then
                    Return True
                ElseIf EntityComparer.Equal(other, Target, EntityComparer.EqualCall) Then
                    Return True
                Else
                    Return False
                End If
            End Function
        End Class
    End Class
End Namespace
