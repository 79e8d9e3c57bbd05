' Builds the per-ped state for PedBehaviorScript. The constructor first gives the context's fields
' their starting values, then binds it to the given ped and runs a fixed setup sequence. Whether
' the ped is the player's character decides several branches: crowd registration, which hotkey
' mode is bound, and whether grabbing may attack. Setup is split into three ControlUtil steps: the
' first runs before Config exists, the second after the grab controller is built, and the third
' after the attack profile is loaded. Helper objects receive this context as an owner while most
' of its fields are still at their defaults.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class PedContext
        ''' <summary>
        ''' Each argument feeds one stage of setup. ped becomes Target. entry is kept in
        ''' _followTarget. pedGroup is used only when the ped is the player's character. profile is
        ''' handed to ProfileLoader near the end.
        ''' </summary>
        Public Sub New(ped As Ped, entry As Menu2.ModManager.ModEntry, pedGroup As PedTracking.PedSystem.Crowds, _
                profile As Global.Game.Animation.AttackProfile)
            ' This default block runs before Target is assigned further down, so anything that
            ' reads Target during this block sees Nothing.
            Config = Nothing
            _followTarget = Nothing
            Handle = Nothing
            Target = Nothing
            IsActive = False
            _activeSpecialAttack = TSpecialAttack.groundPunch
            _pendingSpecialAttack = TSpecialAttack.none
            _specialAttackTarget = Nothing
            IsPaused = True
            FollowDistance = 25.0
            FieldOfView = 90.0
            AllowMove = True
            AllowAttack = True
            AllowRun = True
            IsArmed = True
            IsInvincible = True
            AllowJump = True
            SpeedScale = 1.0
            DamageScale = 1.0
            Speed = -1.0
            Distance = -1.0
            DistanceScale = 1.0
            Offset = 20.0
            Increment = 40.0
            _primaryEntity = Nothing
            _probeEntity = Nothing
            _blockingFlag = False
            ' Owner, Watcher, BankKey, Handle3 and the state slots further down are all built with
            ' Me while Target, Config and Data are still unset, so their constructors cannot rely
            ' on those fields.
            Owner = New BehaviorTimer(Me)
            Data = Nothing
            ' Each list here and below is created new per instance, so two contexts never share
            ' tracked entities, handles or queued actions.
            _trackedEntities = New List(Of Entity)
            IsArmed2 = False
            IsTracking = False
            _isLocked = False
            MaxHealth = 200
            CrowdMember = Nothing
            _isRegistered = False
            _tickCount = 0
            _isClearing = False
            _canReset = True
            IsFinished = False
            IsReady = False
            _isReady = False
            IsGrounded = False
            _lastPosition = New Vector3()
            _lastVelocity = New Vector3()
            _trackedHandles = New List(Of Integer)
            _trackedEntries = New List(Of PedRecord)
            Distance3 = 1.0
            IsMoving = False
            _moveCount = 0
            Target2 = Nothing
            Intensity = 1.0
            Damage = 0.3
            Victim = Nothing
            Watcher = New PedWatcher(Me)
            _isWatching = False
            _isWatched = False
            IsCleanupPending = False
            [Handles] = New List(Of Integer)
            IsRunning = True
            Intensity2 = 1.0
            IsActive2 = False
            ' TargetPosition, ClimbStart, ClimbEnd, ClimbTarget and LevelTarget start from
            ' VectorFactory's zero getter, while other vectors use New Vector3().
            TargetPosition = VectorFactory.Invoke(VectorFactory.ZeroGetter)
            IsEngineStalled = False
            IsBlocked = False
            IsEngaged = False
            IsAlerted = False
            Level = 0
            IsCombatActive = False
            IsFlagged = False
            IsCancelled = False
            IsBlocking = False
            IsArmed3 = False
            IsDescending = False
            Priority = 0
            IsGrounded2 = True
            IsAutopilot = False
            _isMatched = False
            BlendTarget = 1.0
            BlendSpeed = 1.0
            Offset3 = New Vector3()
            _effectHandles = New List(Of Integer)
            Intensity3 = 0.0
            Distance4 = 0.0
            Scale = 0.0
            _primaryEffect = Nothing
            _secondaryEffect = Nothing
            _hasText = False
            ' Text, dictionary and clip names are fetched from HashLookup by numeric key, from
            ' PrimaryTable except _rateName, which uses SecondaryTable. AnimName and AnimDict3
            ' share key 20544, so they resolve to the same entry.
            SecondaryText = HashLookup.Lookup(48034, HashLookup.PrimaryTable)
            PrimaryText = HashLookup.Lookup(13128, HashLookup.PrimaryTable)
            ' _endRatio is exactly 0.04 above _startRatio (0.0811534279584885 -
            ' 0.0411534279584885).
            _startRatio = 0.0411534279584885
            _endRatio = 0.0811534279584885
            Speed2 = 0.0
            SpeedThreshold = 0.0
            MinRate = 0.0
            [Step] = 0.0
            Direction = 1.0
            Intensity4 = 0.0
            HasStarted = False
            Attempts = 0
            Scale2 = 200.0
            Drift = 1.0
            BaseHeight = 3000.0
            _amplitude = 1.0
            _offset = 0.0
            Accumulator = 0.0
            IsHitLocked = False
            ' EntityRef wraps the prop model as a Props entity. It passes the DirectionGetter
            ' vector through FloatMath.Scale with 25.0F, plus a zero vector, False, 50, Nothing
            ' and the driver seat.
            EntityRef = New Global.Game.Animation.EntityHolder(Global.Game.Animation.PropModel, Global.Game.Animation.EntityHolder.TEntType.Props, FloatMath.Scale(VectorFactory.Invoke(VectorFactory.DirectionGetter), 25.0F, FloatMath.Multiplier), New Vector3(), False, 50, Nothing, VehicleSeat.Driver)
            IsStunned = False
            IsStarted = False
            Anchor = Nothing
            Anchor2 = Nothing
            Entries = New List(Of StateBase)
            ActiveActions = New List(Of StateBase)
            HasWarned = False
            RetryCount = 0
            IsBlended = False
            IsFinished2 = False
            ClimbRate = 0.0
            HoverRate = 0.0
            DescentRate = 0.0
            HeightAboveGround = 0.0
            ClimbStart = VectorFactory.Invoke(VectorFactory.ZeroGetter)
            ClimbEnd = VectorFactory.Invoke(VectorFactory.ZeroGetter)
            ClimbTarget = VectorFactory.Invoke(VectorFactory.ZeroGetter)
            IsFrozen = False
            IsAlerted2 = False
            CanFlee = False
            CanWander = False
            IsGearSettled = False
            IsAlerted3 = False
            ForcedState = TForcedFlightState.none
            IsApplied = False
            IsActive3 = False
            Handles2 = New List(Of Integer)
            Scale3 = 1.0
            _isScaled = False
            Engaged = False
            IsAlert = False
            Height = 0.0
            AnimDict = HashLookup.Lookup(48136, HashLookup.PrimaryTable)
            AnimDict2 = HashLookup.Lookup(12994, HashLookup.PrimaryTable)
            Threshold = 0.104
            MaxHeight = -60.0
            Radius = 1.2
            IsBraking = False
            Position2 = New Vector3()
            IsLocked = False
            State = 0
            IsDisabled = False
            LevelTarget = VectorFactory.Invoke(VectorFactory.ZeroGetter)
            IsAutoLevel = False
            IsCalm = False
            IsLeveling = False
            Pitch = 0.0
            Roll = 0.0
            _yaw = 0.0
            LevelingSpeed = 0.0
            LevelingLimit = 4.0
            LandingPoint = New Vector3()
            _landingStart = 0.0
            _landingEnd = 0.0
            LandingStep = 1
            ' _tolerance and _lowerBound form a symmetric band of ±0.001, ten times the 0.0001
            ' _stepSize.
            _stepSize = 0.0001
            _tolerance = 0.001
            _lowerBound = -0.001
            _startClip = HashLookup.Lookup(20670, HashLookup.PrimaryTable)
            _startDict = HashLookup.Lookup(13540, HashLookup.PrimaryTable)
            ' _blendStart and _targetPhase both start at 0.369.
            _blendStart = 0.369
            _blendInTime = 0.5
            _elapsed = 0.0
            _targetPhase = 0.369
            _holdWeight = 8.0
            _rateName = HashLookup.Lookup(8, HashLookup.SecondaryTable)
            _animDict = HashLookup.Lookup(50920, HashLookup.PrimaryTable)
            _animName = HashLookup.Lookup(50932, HashLookup.PrimaryTable)
            _direction = 1
            _poseWeight = 0.0
            _poseIndex = 0
            _poseClip = Nothing
            _poseDict = Nothing
            TargetSpeed = -1
            IsNoseDown = False
            IsRollingBack = False
            _animPlaying = False
            _limit = 10.0
            _isFlightLocked = False
            Cooldown = 1.0
            _isCompleted = False
            _isDetached = False
            CachedEntity = Nothing
            BasePosition2 = New Vector3()
            IsHovering = False
            IsHeliMode = False
            _intensity = 0.0
            IsEnabled = False
            _damageScale = 0.0
            AnimName = HashLookup.Lookup(20544, HashLookup.PrimaryTable)
            AnimDictionary = HashLookup.Lookup(47888, HashLookup.PrimaryTable)
            ElapsedTime = 0.0
            IsAnimating = False
            IsDone = True
            _animOrigin = New Vector3()
            _animProgress = 0.0
            IsGrounded3 = True
            IsHeld = False
            BankKey = New PedDamageHandler(Me)
            Beacons = New List(Of Beacon)
            VisionMode = TVisionMode.default_mode
            IsToggled = False
            TrackedEntities = New List(Of Entity)
            IgnoredEntities = New List(Of Entity)
            Handle3 = New BlipTarget(Me, -1)
            _prop = Nothing
            _reachMin = 1.5
            _reachMax = 1.5
            ' Each slot is a state or task object tied to this context by an integer. Several
            ' slots pass -1, while _groundPunchEffect and _vestSlot share 207 and differ only in
            ' their final flag. The two ApproachPedTask slots take consecutive values, 212 and
            ' 213.
            Candidate = New LightPunchState(Me, -1)
            _bootSlot = New HeavyPunchState(Me, -1)
            _gloveSlot = New CombatState(Me, -1)
            _jacketSlot = New FollowTask(Me, -1)
            _shirtSlot = New ActiveState(Me, 203, False, False, False, False)
            _groundPunchEffect = New ActivePedState(Me, 207, False)
            _vestSlot = New ActivePedState(Me, 207, True)
            _maskSlot = New ApproachPedTask(Me, 212)
            _glassesSlot = New ApproachPedTask(Me, 213)
            _groundEffect = New CoverTask(Me, 210)
            ValveKey = New ClimbTask(Me, -1)
            _keyB = New GuardTask(Me, -1)
            _necklaceSlot = New CombatBehavior(Me, -1)
            _beltSlot = New IdleBehavior(Me, -1)
            ZoneKey = New ChaseBehavior(Me, 9)
            MapKey = New AimTask(Me, 10)
            Candidates = New List(Of StateBase)
            _isOwned = False
            IsRunning2 = False
            LastAnchor = Nothing
            SecondaryHandle = Nothing
            Assignments = New List(Of ActionQueueEntry)
            _isInitialized = False
            KnockedDown = False
            Snapshot = New List(Of ActionQueueEntry)
            _nearbyEntities = New List(Of Entity)
            Targets = New List(Of StateBase)
            _activeEntries = New List(Of StateBase)
            ResetActions = New List(Of StateBase)
            ExitActions = New List(Of StateBase)
            AllTargets = New List(Of StateBase)
            _currentTarget = Nothing
            _phase = 0
            _hitCount = 0
            _ragdollTriggered = False
            _damage = 0.0
            Counter = 0
            LastMode = 0
            HasTarget = False
            HasTimer = False
            Height2 = 0.0
            AnimDict3 = HashLookup.Lookup(20544, HashLookup.PrimaryTable)
            AnimDictionary2 = HashLookup.Lookup(13016, HashLookup.PrimaryTable)
            Blend = 0.0
            TargetBlend = 0.0
            Intensity6 = 0.0
            IsSheltered = False
            Phase2 = 0
            IsAiming = False
            AimPoint = New Vector3()
            Stage = 0
            Fired = 0
            Offset4 = New Vector3()
            Queued = False

            ' From here on, every step works on the supplied ped, so this assignment must stay
            ' ahead of the player comparison, crowd registration and the grab controller.
            Target = ped
            Dim now As Date = Clock.Invoke(Clock.NowGetter)
            ' New TimeSpan(1, 1, 1) is 1 hour, 1 minute and 1 second, that is 3661 seconds.
            ' LastUpdate is the current clock value shifted by that span through
            ' TimerFactory.Shift.
            LastUpdate = TimerFactory.Shift(now, New TimeSpan(1, 1, 1), TimerFactory.Shifter)
            ' IsActive is true only when EntityComparer matches Target against the player's
            ' character. It later gates crowd registration, chooses FlightMode or FlightPhase for
            ' the hotkey, and leaves Data.CanAttack unchanged for the player.
            IsActive = EntityComparer.Compare(Target, ModelLookup.Get(GameWorld.Get(GameWorld.PlayerGetter), ModelLookup.CharacterGetter), EntityComparer.Comparer)
            ModelLoader.Run(ModelLoader.Loader)
            ' This call targets the player's character, not Target, whatever ped the context was
            ' built for. It is issued twice with identical arguments, with Delays.Wait(10, ...)
            ' between the two calls.
            BlipApi.Invoke(BlipFactory.Create(HashBuilder.Build(HashBuilder.Builder), HashLookup.Lookup(746, HashLookup.PrimaryTable), BlipFactory.Creator), ModelLookup.Get(GameWorld.Get(GameWorld.PlayerGetter), ModelLookup.CharacterGetter), False, 1.0, 150.0, False, False, 0.0, BlipApi.Invoker)
            Delays.Wait(10, Delays.Waiter)
            BlipApi.Invoke(BlipFactory.Create(HashBuilder.Build(HashBuilder.Builder), HashLookup.Lookup(746, HashLookup.PrimaryTable), BlipFactory.Creator), ModelLookup.Get(GameWorld.Get(GameWorld.PlayerGetter), ModelLookup.CharacterGetter), False, 1.0, 150.0, False, False, 0.0, BlipApi.Invoker)
            ' Runs PedTasks with SelectedModel at Target's current position and 1.2, before any of
            ' the Incidents objects or Config exist.
            PedTasks.Run(SelectedModel, EntityPosition.Get(Target, EntityPosition.PositionGetter), 1.2, Nothing, PedTasks.Runner)
            ActionRunner.Run(Me, ActionRunner.Runner)

            ' _attackTask is configured in two parts. _effectName is set now, and _logPath and
            ' _bleedRate are set only after Config has been built.
            _attackTask = New Global.Menu.ScriptHost.Incidents()
            DirectCast(_attackTask, Global.Menu.ScriptHost.Incidents)._effectName = LookupHashFour
            If IsActive Then
                ' For any ped other than the player's character, CrowdMember stays Nothing.
                CrowdMember = CrowdRegistry.Register(pedGroup, Target, CrowdRegistry.Registrar)
            End If
            _followTarget = entry
            ' The three ControlUtil steps run in order. FirstStep precedes Config, SecondStep
            ' follows the grab controller setup, and ThirdStep follows the profile load.
            ControlUtil.Apply(Me, ControlUtil.FirstStep)
            ' Config must exist before the hotkey binding just below and the AnimationSync call
            ' further down, because both read its members.
            Config = New PedSettings(Me)
            DirectCast(_attackTask, Global.Menu.ScriptHost.Incidents)._logPath = LookupHashOne
            DirectCast(_attackTask, Global.Menu.ScriptHost.Incidents)._bleedRate = 200
            If IsActive Then
                HotkeyBinder.Bind(Target, Config.FlightMode, HotkeyBinder.Binder)
            Else
                HotkeyBinder.Bind(Target, Config.FlightPhase, HotkeyBinder.Binder)
            End If
            LastCheck = Clock.Invoke(Clock.NowGetter)
            ' ArrayHelper.Pick gets ChannelHandle with bounds 50 and 200. CByte raises an
            ' OverflowException if the value falls outside 0–255 and rounds fractional values.
            Alpha = CByte(ArrayHelper.Pick(ChannelHandle, 50, 200, ArrayHelper.Picker))

            ' Handle2 is a second Incidents object. It gets the same _logPath, _bleedRate of 200
            ' and _effectName as _attackTask, but as a separate instance.
            Handle2 = New Global.Menu.ScriptHost.Incidents()
            DirectCast(Handle2, Global.Menu.ScriptHost.Incidents)._logPath = LookupHashOne
            DirectCast(Handle2, Global.Menu.ScriptHost.Incidents)._bleedRate = 200
            DirectCast(Handle2, Global.Menu.ScriptHost.Incidents)._effectName = LookupHashFour
            ' Invokes a native by numeric hash, passing Target and 100.0 converted through
            ' NativeArgs and NativeArgs2.
            NativeInvoker.Invoke(CType(15865156897723921451UL, Hash), New InputArgument() {NativeArgs.Convert(Target, NativeArgs.Converter), NativeArgs2.Convert(100.0, NativeArgs2.Converter)}, NativeInvoker.Invoker)
            ' Unlike the Config-based binding above, this binding takes its key from EntityKeys
            ' for Target and uses the KeyBinder rather than the Binder.
            HotkeyBinder.Bind(Target, EntityKeys.Get(Target, EntityKeys.KeyGetter), HotkeyBinder.KeyBinder)

            ' Data is built only after Target is set. Its IsFrozen2 flag and the Z of
            ' BasePosition2 are then reset before the animation sync reads its Actor.
            Data = New Grabbing.GrabController(Target)
            Data.IsFrozen2 = False
            Data.BasePosition2.Z = 0.0F
            If Not IsActive Then
                ' Only a ped other than the player's character has CanAttack switched off. For the
                ' player it keeps whatever GrabController set.
                Data.CanAttack = False
            End If
            AnimationSync.Apply(Data.Actor, Config.GrabAnimation, Config.IsGrabbing, AnimationSync.DefaultTarget)

            ControlUtil.Apply(Me, ControlUtil.SecondStep)
            ' The profile is applied after SecondStep and before ThirdStep, so ThirdStep sees the
            ' loaded profile values.
            ProfileLoader.Load(Me, profile, ProfileLoader.Loader)
            ControlUtil.Apply(Me, ControlUtil.ThirdStep)
            ' CooldownStart is the last step and is taken after all setup. It therefore follows
            ' LastCheck by however long the intervening calls took.
            CooldownStart = Clock.Invoke(Clock.NowGetter)
        End Sub
    End Class

End Class
End Namespace
