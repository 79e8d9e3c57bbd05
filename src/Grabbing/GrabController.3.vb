' Plays a timed animation on the Anchor ped and, partway through it, launches Target toward
' Destination or toward Owner. Apply checks whether the sequence may start, arms it and picks the
' clip and its timing values. UpdateState2 then moves it through stages 1 to 5, kept in Charges,
' one step per call. Apply must run first, because UpdateState2 returns at once while Charges is
' 0. LastTime is reset at most stage changes, so both the overall timeout and each stage's wait
' are measured from the last change. CheckAnimation and PlayMovement start and then freeze two
' other clips, and ResetAnimations stops both.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Grabbing
    Partial Public Class GrabController

#Region "Variables"
#End Region

#Region "Initialization"
        ''' <summary>
        ''' forced lets a call through when ActiveIndex is 0 or 1, which would otherwise block or
        ''' cancel it. A call made while Charges is above 0 is always ignored, even when forced, so
        ''' a running sequence cannot be restarted.
        ''' </summary>
        Public Sub Apply(targetPosition As Vector3, scaleFactor As Double, suppressed As Boolean, Optional forced As Boolean = False)
            Dim blocked As Boolean
            ' For example, with ActiveIndex 1 and forced False this guard passes, but the cancel
            ' test further down still fires.
            If ActiveIndex = 0 AndAlso Not forced Then
                blocked = True
            Else
                blocked = Charges > 0
            End If
            If blocked Then
                Return
            End If

            ' Charges is the stage counter read by UpdateState2. Stage 1 is set before any check
            ' below, and a later cancel sets it back to 0.
            Charges = 1
            ' These setup, alert, task and stop calls run before the cancel test. A cancelled call
            ' therefore still leaves these effects in place; only Owner, Destination and Charges
            ' are reset.
            ControllerSetup.Run(Actor, ControllerSetup.StopTarget)
            AlertSystem.SetEnabled(Handle, True, AlertSystem.SetEnabledTarget)
            IsBusy = False

            If EntityChecks.Check(CType(Target, Entity), EntityChecks.SecondaryTarget) Then
                ControllerSetup.Run(Me, ControllerSetup.StartTarget)
            End If
            AnimationPlayer.Stop(CType(Anchor, Ped), DirectCast(AnimClipDict, String), DirectCast(AnimClip, String), 5.0, AnimationPlayer.StopTarget)
            PedTasks.Run(CType(Anchor, Ped), 5.0, PedTasks.RunTarget)

            Dim cancel As Boolean
            ' ActiveIndex 2 or higher continues. Any value below 2, including the -1 that Apply
            ' itself stores, cancels unless forced.
            If Not EntityChecks.Check(CType(Target, Entity), EntityChecks.PrimaryTarget) Then
                cancel = True
            ElseIf ActiveIndex < 2 Then
                cancel = Not forced
            Else
                cancel = False
            End If

            If cancel Then
                Owner = Nothing
                Destination = VectorFactory.Zero(VectorFactory.ZeroTarget)
                Charges = 0
                Return
            End If

            Destination = targetPosition
            IsSuppressed = suppressed

            ' The suppressed branch picks a different clip and later phase thresholds. Radius3
            ' ends stage 3 at 0.236 instead of 0.21, and Duration2 ends stage 4 at 0.416 instead
            ' of 0.34. Cost is the start value passed to the clip's Play call in stage 1.
            If IsSuppressed Then
                AnimDict2 = HashLookup.GetString(15308, HashLookup.GetStringTarget)
                AnimName2 = HashLookup.GetString(47974, HashLookup.GetStringTarget)
                Cost = 0.070863960981369
                Radius3 = 0.236463263750076
                Bonus = 0.170863960981369
                Duration2 = 0.416463263750076
                Limit2 = 1.0
                Floor = 1.0
            Else
                AnimDict2 = HashLookup.GetString(15564, HashLookup.GetStringTarget)
                AnimName2 = HashLookup.GetString(47940, HashLookup.GetStringTarget)
                Cost = 0.06
                Radius3 = 0.21
                Bonus = 0.088
                Duration2 = 0.34
                Limit2 = 0.9
                Floor = 1.0
            End If

            ' The Anchor's current speed, the length of its velocity, becomes BaseRange. Stage 3
            ' adds it to the base force of 50, so a moving Anchor throws harder.
            Dim velocity As Vector3 = EntityPosition.Get(Anchor, EntityPosition.VelocityTarget)
            BaseRange = VectorDistance2.Length(velocity, VectorDistance2.LengthTarget)
            ' After a successful start ActiveIndex is -1, so a later unforced Apply is cancelled
            ' by the check above.
            ActiveIndex = -1
            Scale = scaleFactor

            NativeInvoker.Call(CType(6424377629148148579L, Hash), New InputArgument() {EntityArgs.FromEntity(CType(Target, Entity), EntityArgs.FromEntityTarget), ArgValues.FromInt(200, ArgValues.FromIntTarget)}, NativeInvoker.CallTarget)

            ' HasHit is read by UpdateState2 to choose the clip flags in stage 1 and to run the
            ' effects in stages 2 and 4.
            HasHit = RayCaster.IsBlocked(CType(Anchor, Entity), 2.0, IntersectOptions.Everything, 0.5, False, RayCaster.IsBlockedTarget)
            ' Turns the Anchor toward Destination using the normalized vector from its current
            ' position.
            CameraControl.SetHeading(Anchor, CSng(DirectionMath.ToHeading(VectorMath.Normalize(VectorOps.Subtract(Destination, EntityPosition.Get(Anchor, EntityPosition.PositionTarget), VectorOps.SubtractTarget), VectorMath.NormalizeTarget), DirectionMath.ToHeadingTarget)), CameraControl.SetHeadingTarget)
            ' Starts the clock for the 2000 ms overall timeout and for stage 1.
            LastTime = Clock.Now(Clock.NowTarget)
        End Sub

        ''' <summary>
        ''' Meant to be called repeatedly. The first call starts the clip at twice the given rate
        ''' and returns False. A later call, once the clip reports playing, sets its speed to 0 and
        ''' returns True. The clip is then held on one frame until ResetAnimations stops it.
        ''' </summary>
        Friend Function CheckAnimation(rate As Double) As Boolean
            Dim result As Boolean
            Dim notPlaying As Boolean = Not EntityCheck.IsPlaying(CType(Anchor, Entity), HashLookup.GetString(13334, HashLookup.GetStringTarget), HashLookup.GetString(48034, HashLookup.GetStringTarget), 1.0, EntityCheck.IsPlayingTarget)

            If notPlaying Then
                PedAnimator.Play(CType(Anchor, Ped), HashLookup.GetString(13334, HashLookup.GetStringTarget), HashLookup.GetString(48034, HashLookup.GetStringTarget), 2.0 * rate, Game.Animation.animFlags.unk2_air, False, 1.0, 0.0928097349405289, True, "", -8.0, -1, False, PedAnimator.PlayTarget)
                result = False
            Else
                EntityAnimator.SetSpeed(CType(Anchor, Entity), HashLookup.GetString(13334, HashLookup.GetStringTarget), HashLookup.GetString(48034, HashLookup.GetStringTarget), 0.0, EntityAnimator.SetSpeedTarget)
                result = True
            End If

            Return result
        End Function

        ''' <summary>
        ''' Same start-then-freeze pattern as CheckAnimation. It uses the same dictionary, a
        ''' different clip and a larger start value.
        ''' </summary>
        Friend Function PlayMovement(rate As Double) As Boolean
            Dim result As Boolean
            Dim notPlaying As Boolean = Not EntityCheck.IsPlaying(CType(Anchor, Entity), HashLookup.GetString(13334, HashLookup.GetStringTarget), HashLookup.GetString(48094, HashLookup.GetStringTarget), 1.0, EntityCheck.IsPlayingTarget)

            If notPlaying Then
                PedAnimator.Play(CType(Anchor, Ped), HashLookup.GetString(13334, HashLookup.GetStringTarget), HashLookup.GetString(48094, HashLookup.GetStringTarget), 2.0 * rate, Game.Animation.animFlags.unk2_air, False, 1.0, 0.202793335169554, True, "", -8.0, -1, False, PedAnimator.PlayTarget)
                result = False
            Else
                EntityAnimator.SetSpeed(CType(Anchor, Entity), HashLookup.GetString(13334, HashLookup.GetStringTarget), HashLookup.GetString(48094, HashLookup.GetStringTarget), 0.0, EntityAnimator.SetSpeedTarget)
                result = True
            End If

            Return result
        End Function

        ''' <summary>
        ''' Stops both clips that CheckAnimation and PlayMovement may have frozen, blending out over
        ''' 1.5.
        ''' </summary>
        Friend Sub ResetAnimations()
            AnimationPlayer.Stop(CType(Anchor, Ped), HashLookup.GetString(13334, HashLookup.GetStringTarget), HashLookup.GetString(48034, HashLookup.GetStringTarget), 1.5, AnimationPlayer.StopTarget)
            AnimationPlayer.Stop(CType(Anchor, Ped), HashLookup.GetString(13334, HashLookup.GetStringTarget), HashLookup.GetString(48094, HashLookup.GetStringTarget), 1.5, AnimationPlayer.StopTarget)
        End Sub

        ''' <summary>
        ''' Advances one stage per call. Each stage either waits on a clip-phase check or on time
        ''' since LastTime, and moves on when it passes.
        ''' </summary>
        Friend Sub UpdateState2()
            Dim currentTime As Date
            Dim elapsed As TimeSpan
            Dim flags As Game.Animation.animFlags
            Dim direction As Vector3
            Dim force As Double
            Dim attachTime As Short
            Dim attachment As Game.Animation.AttachmentData

            Dim hasCharges As Boolean = Charges > 0
            If Not hasCharges Then
                Return
            End If

            currentTime = Clock.Now(Clock.NowTarget)
            elapsed = TimeMath.Subtract(currentTime, LastTime, TimeMath.SubtractTarget)
            ' Applies to every stage. More than 2000 ms since the last LastTime reset ends the
            ' sequence through ControllerActions.Complete. Stage 3 does not reset LastTime, so
            ' stages 3 and 4 together must finish within 2000 ms of entering stage 3.
            If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsTarget) > 2000.0 Then
                ControllerActions.Complete(Me, ControllerActions.CompleteTarget)
                Return
            End If

            If Charges = 1 Then
                ' Play is called on every tick until the clip reports playing. With HasHit, the
                ' flags value 48 is used instead of unk2_air.
                If Not EntityCheck.IsPlaying(CType(Anchor, Entity), DirectCast(AnimDict2, String), DirectCast(AnimName2, String), 1.0, EntityCheck.IsPlayingTarget) Then
                    flags = Game.Animation.animFlags.unk2_air
                    If HasHit Then
                        flags = CType(48, Game.Animation.animFlags)
                    End If
                    PedAnimator.Play(CType(Anchor, Ped), DirectCast(AnimDict2, String), DirectCast(AnimName2, String), 5.0, flags, False, 1.0, Cost, True, "", -8.0, -1, False, PedAnimator.PlayTarget)
                Else
                    ' Once the clip runs, it is slowed to 0.2 speed for the hold in stage 2.
                    Charges = 2
                    EntityAnimator.SetSpeed(CType(Anchor, Entity), DirectCast(AnimDict2, String), DirectCast(AnimName2, String), 0.2, EntityAnimator.SetSpeedTarget)
                    LastTime = Clock.Now(Clock.NowTarget)
                End If

            ElseIf Charges = 2 Then
                ' The effect is run on every tick of this stage, not only once.
                If HasHit Then
                    If IsSuppressed Then
                        ControllerEffects.Run(Me, 1.0, ControllerEffects.EnterTarget)
                    Else
                        ControllerEffects.Run(Me, 1.0, ControllerEffects.ExitTarget)
                    End If
                End If

                currentTime = Clock.Now(Clock.NowTarget)
                elapsed = TimeMath.Subtract(currentTime, LastTime, TimeMath.SubtractTarget)
                ' After 300 ms of slow playback the clip speeds up to 1.35 × Intensity × 0.85.
                ' With Intensity 1.0 that is 1.1475.
                If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsTarget) > 300.0 Then
                    Charges = 3
                    EntityAnimator.SetSpeed(CType(Anchor, Entity), DirectCast(AnimDict2, String), DirectCast(AnimName2, String), 1.35 * Intensity * 0.85, EntityAnimator.SetSpeedTarget)
                    LastTime = Clock.Now(Clock.NowTarget)
                End If

            ElseIf Charges = 3 Then
                ' The launch happens once the phase check with Radius3 fails, meaning the clip has
                ' moved past that point.
                If Not EntityCheck.IsPlaying(CType(Anchor, Entity), DirectCast(AnimDict2, String), DirectCast(AnimName2, String), Radius3, EntityCheck.IsPlayingTarget) Then
                    Charges = 4
                    ControllerSetup.Run(Actor, ControllerSetup.StopTarget)
                    AlertSystem.SetEnabled(Handle, False, AlertSystem.SetEnabledTarget)

                    ' If Target is no longer valid, the stage still advances to 4 and Expiry is
                    ' still set, but nothing is launched.
                    If EntityChecks.Check(CType(Target, Entity), EntityChecks.PrimaryTarget) Then
                        HasStarted = True
                        IsHostile = True
                        EntityCleanup.Clear(Target, EntityCleanup.ClearTarget)
                        EntityActions.Apply(Target, VectorFactory.Zero(VectorFactory.ZeroTarget), EntityActions.VelocityTarget)
                        EntityMarker.Mark(Target, EntityMarker.MarkTarget)
                        If Not ObjectChecks.Exists(Target, ObjectChecks.ExistsTarget) Then
                            AnimationControl.Set(Target, True, AnimationControl.SetTarget)
                        End If

                        ' The aim runs from Target's root offset toward Destination. It is
                        ' replaced by the aim toward Owner's position when Owner passes the
                        ' primary check.
                        direction = VectorMath.Normalize(VectorOps.Subtract(Destination, BoneOps.GetOffsetPosition(Target, New Vector3(), BoneOps.GetOffsetPositionTarget), VectorOps.SubtractTarget), VectorMath.NormalizeTarget)
                        If EntityChecks.Check(CType(Owner, Entity), EntityChecks.PrimaryTarget) Then
                            direction = VectorMath.Normalize(VectorOps.Subtract(ControllerTargets.GetPosition(Me, CType(Owner, Entity), ControllerTargets.GetPositionTarget), BoneOps.GetOffsetPosition(Target, New Vector3(), BoneOps.GetOffsetPositionTarget), VectorOps.SubtractTarget), VectorMath.NormalizeTarget)
                        End If

                        If EntityChecks.Check(CType(Target, Entity), EntityChecks.SecondaryTarget) Then
                            SoundPlayer.PlayFromEntity(-1, HashLookup.GetString(45594, HashLookup.GetStringTarget), CType(Target, Entity), HashLookup.GetString(45626, HashLookup.GetStringTarget), SoundPlayer.PlayFromEntityTarget)
                        ElseIf EntityChecks.Check(CType(Target, Entity), EntityChecks.TertiaryTarget) Then
                            SoundPlayer.PlayFromEntity(-1, HashLookup.GetString(45520, HashLookup.GetStringTarget), CType(Target, Entity), "", SoundPlayer.PlayFromEntityTarget)
                        End If

                        NativeCover.Run(Me, CType(Target, Entity), NativeCover.RunTarget)
                        CachedMaxIndex = KillCount
                        CachedIndex = Limit
                        DensityScale = Distance

                        ' Both branches replace the starting 50. Example with BaseRange 2, Pitch
                        ' 1.5, Scale 1 and CanMove True: force is 52 × 1.5 = 78. With Speed 4 on
                        ' the secondary branch it is 208.
                        force = 50.0
                        If EntityChecks.Check(CType(Target, Entity), EntityChecks.SecondaryTarget) Then
                            force = (50.0 + BaseRange) * Speed
                            PedRagdoll.Start(CType(Target, Ped), 1000, 1000, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.StartTarget)
                        Else
                            force = (50.0 + BaseRange) * Pitch
                            If Not CanMove Then
                                force *= EntityWeight.Factor(CType(Target, Entity), EntityWeight.FactorTarget)
                            End If
                        End If
                        force *= Scale

                        ' Only this call is capped at 200, so 208 becomes 200 here. Velocity2
                        ' below uses the uncapped force, so its length is 208.
                        EntityForcer.Apply(CType(Target, Entity), MathUtil.Min(200.0, force, MathUtil.MinTarget), EntityForcer.ApplyTarget)
                        Velocity2 = FloatMath.Multiply(direction, CSng(force), FloatMath.MultiplyTarget)
                        ' When Target is the player's character, the launch velocity is halved,
                        ' for example from 78 to 39.
                        If EntityComparer.Compare(CType(Target, Entity), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.GetPlayerTarget), ModelLookup.GetCharacterTarget), EntityComparer.MatchesTarget) Then
                            Velocity2 = FloatMath.Multiply(Velocity2, 0.5F, FloatMath.MultiplyTarget)
                        End If

                        Dim attach As Boolean
                        If EntityChecks.Check(CType(Target, Entity), EntityChecks.SecondaryTarget) Then
                            attach = True
                        Else
                            attach = EntityChecks.Check(CType(Owner, Entity), EntityChecks.PrimaryTarget)
                        End If

                        ' Secondary-check targets, or any target with a valid Owner, get
                        ' AttachmentData instead of a direct push. Its time is 500, or 250 for the
                        ' player's character. The other targets get Velocity2 as velocity plus one
                        ' tenth of it as force.
                        If attach Then
                            attachTime = 500
                            If EntityComparer.Compare(CType(Target, Entity), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.GetPlayerTarget), ModelLookup.GetCharacterTarget), EntityComparer.MatchesTarget) Then
                                attachTime = 250
                            End If
                            attachment = New Game.Animation.AttachmentData(CType(Target, Entity), Velocity2, attachTime, Bone.SKEL_ROOT, "")
                        Else
                            EntityActions.Apply(Target, Velocity2, EntityActions.VelocityTarget)
                            EntityActions.Apply(Target, FloatMath.Multiply(Velocity2, 0.1F, FloatMath.MultiplyTarget), EntityActions.ForceTarget)
                        End If
                    End If

                    ' Expiry is set whenever this stage ends, whether or not a launch happened.
                    Expiry = Clock.Now(Clock.NowTarget)
                End If

            ElseIf Charges = 4 Then
                ' Here the effect targets are swapped compared with stage 2: suppressed runs Exit
                ' and unsuppressed runs Enter.
                If HasHit Then
                    If IsSuppressed Then
                        ControllerEffects.Run(Me, 1.0, ControllerEffects.ExitTarget)
                    Else
                        ControllerEffects.Run(Me, 1.0, ControllerEffects.EnterTarget)
                    End If
                End If

                ' When the phase check with Duration2 fails, the clip slows to 0.25 speed and a
                ' 200 ms final wait starts.
                If Not EntityCheck.IsPlaying(CType(Anchor, Entity), DirectCast(AnimDict2, String), DirectCast(AnimName2, String), Duration2, EntityCheck.IsPlayingTarget) Then
                    Charges = 5
                    EntityAnimator.SetSpeed(CType(Anchor, Entity), DirectCast(AnimDict2, String), DirectCast(AnimName2, String), 0.25, EntityAnimator.SetSpeedTarget)
                    LastTime = Clock.Now(Clock.NowTarget)
                End If

            ElseIf Charges = 5 Then
                currentTime = Clock.Now(Clock.NowTarget)
                elapsed = TimeMath.Subtract(currentTime, LastTime, TimeMath.SubtractTarget)
                If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsTarget) > 200.0 Then
                    ControllerActions.Complete(Me, ControllerActions.CompleteTarget)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Does nothing unless a sequence is running. Target is cleared before the End setup runs,
        ''' and Owner is cleared only after the clip is stopped.
        ''' </summary>
        Friend Sub Release()
            Dim hasCharges As Boolean = Charges > 0
            If Not hasCharges Then
                Return
            End If

            Charges = 0
            ' Intensity goes back to 1.0, so the next stage 3 speed starts from 1.1475 again.
            Intensity = 1.0
            Target = Nothing
            ControllerSetup.Run(Me, ControllerSetup.EndTarget)
            AnimationPlayer.Stop(CType(Anchor, Ped), DirectCast(AnimDict2, String), DirectCast(AnimName2, String), 1.0, AnimationPlayer.StopTarget)
            Owner = Nothing
        End Sub
#End Region

    End Class
End Namespace
