' Runs a scripted dash for the player's character as a numbered state machine held in ModeIndex.
' AttachTarget prepares it: it stores the chosen entry in ModeHandle, sets ModeIndex to 1, spawns
' a figure and stamps LastTimestamp. UpdateBehavior then moves through five modes: wind-up, dash
' out to EndPosition, pause, return to BasePosition, and finish. ProcessIdleState backs out only
' while the wind-up is still pending. LastTimestamp is shared by every step and is refreshed only
' when the mode changes, so it acts as a watchdog clock for each phase.
Imports GTA
Imports GTA.Math
Imports Menu2

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Friend Sub UpdateBehavior()
            Dim ped As Ped = ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerAccessor), ModelLookup.CharacterAccessor)

            ' RouteHandle is built from origin, rotation and time values on the first call only;
            ' each later call releases that same handle.
            If RouteHandle Is Nothing Then
                RouteHandle = CameraFactory.Create(VectorFactory.Create(VectorFactory.OriginAccessor), VectorFactory.Create(VectorFactory.RotationAccessor), TimeSource.GetValue(TimeSource.ValueAccessor), CameraFactory.CreateAccessor)
            Else
                CameraRelease.Release(CType(RouteHandle, Camera), CameraRelease.ReleaseAccessor)
            End If

            ' Give up when the last step took too long
            Dim currentTime As Date = ClockHelper.GetNow(ClockHelper.NowAccessor)
            ' Because LastTimestamp is reset only on transitions, each whole phase must finish
            ' within 2000 ms. That includes the full dash out and back, not just a single tick.
            Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, LastTimestamp, TimeMath.SubtractAccessor)
            If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.MillisecondsAccessor) > 2000.0 Then
                ' The state is set once before the switch and once after it. The character is
                ' looked up again each time, because the switch can replace the player's
                ' character.
                EntityStateSetter.SetState(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerAccessor), ModelLookup.CharacterAccessor), True, True, EntityStateSetter.StateAccessor)
                ModeSwitcher.Switch(Me, CType(ModeHandle, ModManager.ModEntry), False, 100, ModeSwitcher.SwitchAccessor)
                EntityStateSetter.SetState(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerAccessor), ModelLookup.CharacterAccessor), True, True, EntityStateSetter.StateAccessor)
                ' The recovery puts the character back at BasePosition, the point recorded during
                ' the wind-up.
                EntityForceUtil.SetPosition(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerAccessor), ModelLookup.CharacterAccessor), BasePosition, False, EntityForceUtil.PositionAccessor)
                EntityMarker.Mark(Me, EntityMarker.ScriptAccessor)
                Return
            End If

            ' The context's LastUpdate is refreshed on every tick that survives the timeout check,
            ' whatever the current mode.
            If ArchiveHandle IsNot Nothing Then
                CType(ArchiveHandle, PedContext).LastUpdate = ClockHelper.GetNow(ClockHelper.NowAccessor)
            End If

            If ModeIndex = 1 Then
                ' Remember where the move starts
                BasePosition = PositionReader.GetPosition(ped, PositionReader.PositionAccessor)
                ' If the animation is not yet reported as playing, it is started and the tick
                ' ends. Mode 1 repeats until the check passes or the 2000 ms watchdog fires.
                If Not EntityCheck.IsPlayingAnimation(ped, TextTable.GetText(13016, TextTable.TextAccessor), TextTable.GetText(20544, TextTable.TextAccessor), 1.0, EntityCheck.PlayingAccessor) Then
                    PedAnimator.PlayAnimation(ped, TextTable.GetText(13016, TextTable.TextAccessor), TextTable.GetText(20544, TextTable.TextAccessor), 8.0, PedAnimations.animFlags.LoopedUpperBody, False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.PlayAnimationAccessor)
                    Return
                End If

                ' The watchdog clock is restarted here, so the outbound dash gets its own 2000 ms.
                ModeIndex = 2
                LastTimestamp = ClockHelper.GetNow(ClockHelper.NowAccessor)

                Dim direction As Vector3 = VectorFactory.Create(VectorFactory.DirectionAccessor)
                ' Z is zeroed so EndPosition stays level with the start. The vector is not
                ' normalised again afterwards. For example, (0.6, 0.8, 0) gives an offset of (60,
                ' 80, 0), exactly 100 units, but any original Z component makes the target closer
                ' than 100.
                direction.Z = 0.0F
                EndPosition = VectorOps.Apply(PositionReader.GetPosition(ped, PositionReader.PositionAccessor), FloatMath.Scale(direction, 100.0F, FloatMath.ScaleAccessor), VectorOps.AddAccessor)
                ' The character faces the dash direction before any velocity is applied.
                CameraControl.SetHeading(ped, CSng(DirectionMath.ToHeading(direction, DirectionMath.HeadingAccessor)), CameraControl.HeadingAccessor)
                EntityStateSetter.SetState(ped, False, True, EntityStateSetter.StateAccessor)

                ' These factors scale the effect arguments for the wind-up. The arrival burst uses
                ' 0.2 instead of 0.1 for the scale.
                Dim effectScale As Double = 0.1
                Dim effectAlpha As Double = 0.5
                ' The same effect pair is attached to seven bones. Each bone is identified by the
                ' numeric id passed here, and all seven calls share the same arguments.
                EffectSpawner.StartOnBone(ped, 57005, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * effectScale, 1.0 * effectAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                EffectSpawner.StartOnBone(ped, 18905, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * effectScale, 1.0 * effectAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                EffectSpawner.StartOnBone(ped, 52301, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * effectScale, 1.0 * effectAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                EffectSpawner.StartOnBone(ped, 14201, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * effectScale, 1.0 * effectAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                EffectSpawner.StartOnBone(ped, 31086, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * effectScale, 1.0 * effectAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                EffectSpawner.StartOnBone(ped, 45509, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * effectScale, 1.0 * effectAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                EffectSpawner.StartOnBone(ped, 40269, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * effectScale, 1.0 * effectAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                ' Plays on the character with 0.8 as its fourth argument. The arrival call uses
                ' 0.65 there instead.
                BlipApi.Play(BlipFactory.Create(HashBuilder.Build(HashBuilder.BuildAccessor), TextTable.GetText(20606, TextTable.TextAccessor), BlipFactory.CreateAccessor), ped, False, 0.8, 150.0, False, False, 0.0, BlipApi.PlayAccessor)
                Return
            ElseIf ModeIndex = 2 Then
                ' Dash towards the end of the course
                EntityAnimator.ApplyAnimation(ped, TextTable.GetText(13016, TextTable.TextAccessor), TextTable.GetText(20544, TextTable.TextAccessor), 2.0, EntityAnimator.AnimationAccessor)
                ' This is a unit vector pointing from the character's current position to
                ' EndPosition, and it is recomputed every tick so the course corrects itself.
                Dim chaseDirection As Vector3 = VectorMath.Normalize(VectorOps.Apply(EndPosition, PositionReader.GetPosition(ped, PositionReader.PositionAccessor), VectorOps.SubtractAccessor), VectorMath.NormalizeAccessor)
                ' The cast runs from the character's position along the vertical vector scaled by
                ' 30 and tests against the map only.
                Dim groundHit As RaycastResult = GroundRaycaster.Raycast(PositionReader.GetPosition(ped, PositionReader.PositionAccessor), VectorOps.Apply(PositionReader.GetPosition(ped, PositionReader.PositionAccessor), FloatMath.Scale(VectorFactory.Create(VectorFactory.VerticalAccessor), 30.0F, FloatMath.ScaleAccessor), VectorOps.AddAccessor), IntersectOptions.Map, GroundRaycaster.RaycastAccessor)
                If HitUtil.DidHit(groundHit, HitUtil.DidHitAccessor) Then
                    ' When the ray hits, Z becomes hitZ + 0.9 − pedZ, which steers the character
                    ' toward 0.9 above the hit point. For example, with pedZ 10 and hitZ 9.5 the
                    ' result is 0.4, which becomes a vertical velocity of 40 after scaling. Z is
                    ' not normalised together with X and Y.
                    chaseDirection.Z = CSng((PositionReader.GetPosition(ped, PositionReader.PositionAccessor).Z - 0.9 - DistanceHelper.GetHitPosition(groundHit, DistanceHelper.HitPositionAccessor).Z) * -1.0)
                End If
                ' This is applied every tick before the velocity is overwritten on the next line.
                EntityForcer.Apply(ped, 2000.0, EntityForcer.ForceAccessor)
                EntityActions.SetVector(ped, FloatMath.Scale(chaseDirection, 100.0F, FloatMath.ScaleAccessor), EntityActions.VelocityAccessor)
                CameraControl.SetHeading(ped, CSng(DirectionMath.ToHeading(chaseDirection, DirectionMath.HeadingAccessor)), CameraControl.HeadingAccessor)

                Dim currentPosition As Vector3 = PositionReader.GetPosition(ped, PositionReader.PositionAccessor)
                ' Arrival counts as anything within 2 units of EndPosition, since the character is
                ' unlikely to land on it exactly.
                If DistanceCalc.Distance(currentPosition, EndPosition, DistanceCalc.DistanceAccessor) < 2.0F Then
                    ModeIndex = 3
                    ' Velocity is zeroed so the character stops at the target instead of carrying
                    ' momentum into the pause.
                    EntityActions.SetVector(ped, New Vector3(), EntityActions.VelocityAccessor)
                    ' Restarts the watchdog clock for the mode-3 animation wait.
                    LastTimestamp = ClockHelper.GetNow(ClockHelper.NowAccessor)
                    ModeSwitcher.Switch(Me, CType(ModeHandle, ModManager.ModEntry), False, 100, ModeSwitcher.SwitchAccessor)
                    AnimationControl.Toggle(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerAccessor), ModelLookup.CharacterAccessor), True, AnimationControl.PrimaryAccessor)
                    ' Yields for 100 ms so the switch and toggles can take effect before the
                    ' character is looked up again.
                    PriorityHelper.Wait(100, PriorityHelper.WaitAccessor)

                    ' ped is refreshed because the switch may have changed the player's character.
                    ' The arrival effects below must attach to the current one.
                    ped = ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerAccessor), ModelLookup.CharacterAccessor)
                    AnimationControl.Toggle(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerAccessor), ModelLookup.CharacterAccessor), True, AnimationControl.SecondaryAccessor)
                    EntityMarker.Mark(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerAccessor), ModelLookup.CharacterAccessor), EntityMarker.PedAccessor)

                    ' The arrival burst uses twice the wind-up scale and the same alpha.
                    Dim arrivalScale As Double = 0.2
                    Dim arrivalAlpha As Double = 0.5
                    EffectSpawner.StartOnBone(ped, 57005, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * arrivalScale, 1.0 * arrivalAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                    EffectSpawner.StartOnBone(ped, 18905, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * arrivalScale, 1.0 * arrivalAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                    EffectSpawner.StartOnBone(ped, 52301, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * arrivalScale, 1.0 * arrivalAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                    EffectSpawner.StartOnBone(ped, 14201, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * arrivalScale, 1.0 * arrivalAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                    EffectSpawner.StartOnBone(ped, 31086, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * arrivalScale, 1.0 * arrivalAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                    EffectSpawner.StartOnBone(ped, 45509, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * arrivalScale, 1.0 * arrivalAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                    EffectSpawner.StartOnBone(ped, 40269, TextTable.GetText(20560, TextTable.TextAccessor), TextTable.GetText(12796, TextTable.TextAccessor), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1.0 * arrivalScale, 1.0 * arrivalAlpha, 2000, ped, -1.0, -1.0, True, EffectSpawner.BoneEffectAccessor)
                    BlipApi.Play(BlipFactory.Create(HashBuilder.Build(HashBuilder.BuildAccessor), TextTable.GetText(20606, TextTable.TextAccessor), BlipFactory.CreateAccessor), ped, False, 0.65, 150.0, False, False, 0.0, BlipApi.PlayAccessor)
                End If
                ' A mode-2 tick always ends here, whether or not the character arrived.
                Return
            ElseIf ModeIndex = 3 Then
                ' Mode 3 waits on the same animation check as mode 1 before the return trip may
                ' start.
                If Not EntityCheck.IsPlayingAnimation(ped, TextTable.GetText(13016, TextTable.TextAccessor), TextTable.GetText(20544, TextTable.TextAccessor), 1.0, EntityCheck.PlayingAccessor) Then
                    PedAnimator.PlayAnimation(ped, TextTable.GetText(13016, TextTable.TextAccessor), TextTable.GetText(20544, TextTable.TextAccessor), 8.0, PedAnimations.animFlags.LoopedUpperBody, False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.PlayAnimationAccessor)
                    Return
                End If

                ModeIndex = 4
                EntityStateSetter.SetState(ped, False, True, EntityStateSetter.StateAccessor)
                ' Snapping to EndPosition makes the return start exactly at the target, whatever
                ' part of the 2-unit tolerance the dash actually used.
                EntityForceUtil.SetPosition(ped, EndPosition, False, EntityForceUtil.PositionAccessor)
                ' Restarts the watchdog clock, so the whole return trip must fit within 2000 ms.
                LastTimestamp = ClockHelper.GetNow(ClockHelper.NowAccessor)
                Return
            ElseIf ModeIndex = 4 Then
                ' Head back to the starting point
                AnimationControl.Toggle(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerAccessor), ModelLookup.CharacterAccessor), False, AnimationControl.PrimaryAccessor)
                ' The animation is reapplied every tick of the return with 2.0 as its rate
                ' argument. The value 1.0 is used once the character is back.
                EntityAnimator.ApplyAnimation(ped, TextTable.GetText(13016, TextTable.TextAccessor), TextTable.GetText(20544, TextTable.TextAccessor), 2.0, EntityAnimator.AnimationAccessor)
                ' This mirrors mode 2, but aims at BasePosition instead of EndPosition.
                Dim returnDirection As Vector3 = VectorMath.Normalize(VectorOps.Apply(BasePosition, PositionReader.GetPosition(ped, PositionReader.PositionAccessor), VectorOps.SubtractAccessor), VectorMath.NormalizeAccessor)
                Dim returnHit As RaycastResult = GroundRaycaster.Raycast(PositionReader.GetPosition(ped, PositionReader.PositionAccessor), VectorOps.Apply(PositionReader.GetPosition(ped, PositionReader.PositionAccessor), FloatMath.Scale(VectorFactory.Create(VectorFactory.VerticalAccessor), 30.0F, FloatMath.ScaleAccessor), VectorOps.AddAccessor), IntersectOptions.Map, GroundRaycaster.RaycastAccessor)
                If HitUtil.DidHit(returnHit, HitUtil.DidHitAccessor) Then
                    returnDirection.Z = CSng((PositionReader.GetPosition(ped, PositionReader.PositionAccessor).Z - 0.9 - DistanceHelper.GetHitPosition(returnHit, DistanceHelper.HitPositionAccessor).Z) * -1.0)
                End If
                EntityForcer.Apply(ped, 2000.0, EntityForcer.ForceAccessor)
                ' This uses the same speed as the outbound dash: the unit horizontal direction
                ' times 100, plus the ground-following Z from above.
                EntityActions.SetVector(ped, FloatMath.Scale(returnDirection, 100.0F, FloatMath.ScaleAccessor), EntityActions.VelocityAccessor)

                Dim currentPosition As Vector3 = PositionReader.GetPosition(ped, PositionReader.PositionAccessor)
                ' Heading is updated only while more than 10 units out, so the final approach
                ' keeps the last heading instead of following a direction that swings near the
                ' target.
                If DistanceCalc.Distance(currentPosition, BasePosition, DistanceCalc.DistanceAccessor) > 10.0F Then
                    CameraControl.SetHeading(ped, CSng(DirectionMath.ToHeading(returnDirection, DirectionMath.HeadingAccessor)), CameraControl.HeadingAccessor)
                End If

                currentPosition = PositionReader.GetPosition(ped, PositionReader.PositionAccessor)
                ' The return needs to come within 1 unit, which is tighter than the 2 units used
                ' on the outbound dash.
                If DistanceCalc.Distance(currentPosition, BasePosition, DistanceCalc.DistanceAccessor) < 1.0F Then
                    ModeIndex = 5
                    ' Starts the 500 ms finishing delay that mode 5 measures.
                    LastTimestamp = ClockHelper.GetNow(ClockHelper.NowAccessor)
                    EntityStateSetter.SetState(ped, True, True, EntityStateSetter.StateAccessor)
                    ' The character is placed 0.5 units along the vertical vector from
                    ' BasePosition, not exactly on it.
                    EntityForceUtil.SetPosition(ped, VectorOps.Apply(BasePosition, FloatMath.Scale(VectorFactory.Create(VectorFactory.VerticalAccessor), 0.5F, FloatMath.ScaleAccessor), VectorOps.AddAccessor), False, EntityForceUtil.PositionAccessor)
                    EntityAnimator.ApplyAnimation(ped, TextTable.GetText(13016, TextTable.TextAccessor), TextTable.GetText(20544, TextTable.TextAccessor), 1.0, EntityAnimator.AnimationAccessor)
                    ' Uses the same animation pair as the rest of the sequence, with 3.0 as the
                    ' final numeric argument.
                    SpeechHelper.Stop(ped, TextTable.GetText(13016, TextTable.TextAccessor), TextTable.GetText(20544, TextTable.TextAccessor), 3.0, SpeechHelper.StopAnimProc)
                End If
                Return
            ElseIf ModeIndex = 5 Then
                ' Mode 5 measures again against the timestamp set when the return completed.
                currentTime = ClockHelper.GetNow(ClockHelper.NowAccessor)
                elapsed = TimeMath.Subtract(currentTime, LastTimestamp, TimeMath.SubtractAccessor)
                ' 500 ms is shorter than the 2000 ms watchdog, so this normal finish is reached
                ' before the recovery path can fire.
                If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.MillisecondsAccessor) > 500.0 Then
                    EntityMarker.Mark(Me, EntityMarker.ScriptAccessor)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Does nothing when no sequence is running (ModeIndex 0). It only acts during the mode-1
        ''' wind-up, switching back with True and marking the script. Later modes are left to
        ''' UpdateBehavior.
        ''' </summary>
        Friend Sub ProcessIdleState()
            If ModeIndex > 0 Then
                Dim player As Ped = ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerAccessor), ModelLookup.CharacterAccessor)
                If ModeIndex = 1 Then
                    ModeSwitcher.Switch(Me, CType(ModeHandle, ModManager.ModEntry), True, 100, ModeSwitcher.SwitchAccessor)
                    EntityMarker.Mark(Me, EntityMarker.ScriptAccessor)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Starts the dash sequence for an entry, and must run before UpdateBehavior, which depends
        ''' on the ModeHandle, ModeIndex and LastTimestamp set here. A null entry, or one identical
        ''' to LogWriter, just performs a switch using CurrentMode as the flag and returns. It also
        ''' returns early if the overlay check reports busy, or if the prompt result converts to
        ''' True for an entry that fails validation.
        ''' </summary>
        Friend Sub AttachTarget(ByVal entry As ModManager.ModEntry)
            If entry Is Nothing OrElse LogWriter Is entry Then
                ModeSwitcher.Switch(Me, entry, CInt(CurrentMode) <> 0, 100, ModeSwitcher.SwitchAccessor)
                Return
            End If

            ' The overlay is made visible before its state is evaluated. Any True result aborts
            ' the start with nothing changed.
            OverlayHandleA.IsVisibleBody = True
            Dim overlayBusy As Boolean = BoolHelper.ToBoolean(OverlayCheck.Evaluate(OverlayHandleA, ObjectChecks.Check(OverlayHandleA, ObjectChecks.StateAccessor), False, False, OverlayCheck.EvaluateAccessor), BoolHelper.ConvertAccessor)
            If overlayBusy Then Return

            If Not ObjectChecks.Check(entry, ObjectChecks.ValidAccessor) Then
                ' The prompt is only shown for entries that fail the validity check. Valid entries
                ' go straight to setup.
                Dim declined As Boolean = BoolHelper.ToBoolean(TextStyle.IsConfirmed(PromptBuilder.Show(entry, CStr(LookupHashOne), CType(DefaultEvent, Global.Menu.ScriptHost), PromptBuilder.ShowAccessor), TextStyle.ConfirmAccessor), BoolHelper.ConvertAccessor)
                If declined Then Return
            End If

            ' From here on the sequence is committed, and all the state that UpdateBehavior reads
            ' is assigned in this block.
            MessageSender.Send(MenuHandle2, MessageSender.MenuAccessor)
            ModeHandle = entry
            ' Mode 1 makes the next UpdateBehavior tick begin with the wind-up animation.
            ModeIndex = 1
            IsActive2 = True
            ModelLoader.Load(ModelLoader.LoadAccessor)
            _currentTransformation = CurrentMode

            ' Spawn the figure near the player
            Dim model As Model = Bones.GetModel(ModeHandle, 0, Bones.ModelAccessor)
            ' The model is requested before the spawn so it can be loaded when CreatePed runs.
            ModelUnloader.Request(model, ModelUnloader.RequestAccessor)
            ' Spawns the figure at a random point from Geometry using 150 and 15. It uses the
            ' first model of the entry, the same one requested above.
            Dim spawnedPed As Ped = Placement.CreatePed(Bones.GetModel(ModeHandle, 0, Bones.ModelAccessor), Geometry.RandomPointAround(150.0, 15.0, True, Geometry.PointAccessor), Placement.CreateAccessor)
            ' Yields 50 ms, then checks that the spawned figure exists before it is sent, so a
            ' failed spawn is skipped quietly.
            PriorityHelper.Wait(50, PriorityHelper.WaitAccessor)
            If EntityChecker.Exists(spawnedPed, EntityChecker.ExistsAccessor) Then
                MessageSender.Send(spawnedPed, MessageSender.PedAccessor)
            End If

            ' Stamping the clock last means the mode-1 wind-up has 2000 ms from setup to get its
            ' animation playing before UpdateBehavior's recovery path takes over.
            LastTimestamp = ClockHelper.GetNow(ClockHelper.NowAccessor)
        End Sub
    End Class
End Namespace
