' Drives a grab-and-fall reaction through an integer State: 0 is idle, 1 plays the chosen clip, 2
' waits to release and push the target, and 3 waits for the clip to pass BalanceThreshold before
' refreshing. ApplyFallReaction picks the clip and its tuning values and sets the starting state.
' UpdateBalance is then called repeatedly to advance the stages. PlayAndReset, UpdateAnimation and
' AbortReaction end or clear the reaction in different ways, and StartRecovery handles the
' recovery step. All of them share Anchor, Target, Context, CurrentAnimDict and the tuning fields
' set when a pose is chosen.
Namespace Grabbing
Partial Public Class GrabController


    ''' <summary>
    ''' Set to True by StartRecovery and cleared again each time ApplyFallReaction starts a new
    ''' reaction.
    ''' </summary>
    Private Recovering As Boolean

    Public Sub ApplyFallReaction(Optional blind As Boolean = False, Optional playTargetClip As Boolean = True, Optional ragdollTarget As Boolean = True, Optional silent As Boolean = False, Optional force As Boolean = False)

        ' Without force, a reaction starts only from idle (State 0), when the controller is not
        ' busy and ActiveIndex is set. UpdateAnimation resets ActiveIndex to -1, so after it runs
        ' only a forced call can start again.
        Dim canStart As Boolean = force OrElse (State = 0 AndAlso Not PedQuery.Has(Me, PedQuery.Busy) AndAlso ActiveIndex > -1)

        If canStart Then

            IsAlerted = False
            Recovering = False

            ' Blind, or a handle already in combat, takes the non-visual branch further down,
            ' which ends the reaction and drops Target.
            CanSeePlayer = Not blind AndAlso Not PedQuery.Has(Handle, PedQuery.InCombat)

            ControllerSetup.Apply(Actor, ControllerSetup.Attach)

            ' When the player model is near the anchor there is a short wait before alerting. The
            ' same check and wait happen again in the non-visual branch.
            Dim playerNear As Boolean = EntityComparer.IsNear(Anchor, ModelLookup.Find(GameWorld.GetPlayer(GameWorld.Token), ModelLookup.Token), EntityComparer.Token)
            If playerNear Then
                Delays.Wait(10, Delays.Token)
            End If

            ' A silent call, or a handle already in combat, skips the alert setup.
            Dim raiseAlert As Boolean = Not silent AndAlso Not PedQuery.Has(Handle, PedQuery.InCombat)
            If raiseAlert Then
                ControllerSetup.Apply(Me, ControllerSetup.Alert)
            End If

            Dim targetExists As Boolean = EntityChecks.Check(Target, EntityChecks.ExistsCheck)

            If targetExists Then

                AnimationControl.SetBlocking(Target, True, AnimationControl.Token)
                EntityMarker.Mark(Target, EntityMarker.Token)

                ' The clip is stopped only on a live target. A dead one keeps its blocking and
                ' mark but gets no animation change.
                Dim targetAlive As Boolean = EntityChecks.Check(Target, EntityChecks.Alive)

                If targetAlive Then

                    Dim playClip As Boolean = playTargetClip

                    If playClip Then
                        AnimationPlayer.Stop(Target, HashLookup.Get(12994, HashLookup.Token), HashLookup.Get(48136, HashLookup.Token), 1.5, AnimationPlayer.Token)
                    End If

                End If

            Else

                ' With no target there is nothing to react with, so the non-visual branch is
                ' forced.
                CanSeePlayer = False

            End If

            ' State 2 is the default outcome. It stays 2 with an empty Context if no pose below
            ' has a non-empty clip name.
            State = 2

            ' Both grab clips on the anchor are stopped, and Context and CurrentAnimDict are
            ' cleared, so UpdateBalance only sees the pose chosen here.
            AnimationPlayer.Stop(Anchor, AnimDict, AnimName, 1.5, AnimationPlayer.Token)
            AnimationPlayer.Stop(Anchor, AnimClipDict, AnimClip, 1.5, AnimationPlayer.Token)

            Context = ""
            CurrentAnimDict = ""

            Dim seesPlayer As Boolean = CanSeePlayer

            If seesPlayer Then

                ' Three poses exist: looping or hearing, then armed, then run. Each one applies
                ' only when its clip name is non-empty, and it sets State 1 so UpdateBalance
                ' starts by requesting that clip.
                Dim idlePose As Boolean = IsLooping OrElse CanHear

                If idlePose Then

                    Dim hasGroup As Boolean = NativeInput.Compare(Group, "", False, NativeInput.Token) <> 0

                    If hasGroup Then

                        State = 1
                        Context = Group
                        CurrentAnimDict = IdleAnimDict
                        BlendWeight = 0
                        ' Accuracy and BalanceThreshold are the clip phases UpdateBalance uses for
                        ' the release and for the refresh. Here the release comes at 0.108 and the
                        ' refresh at 0.223.
                        Accuracy = 0.108
                        BalanceThreshold = 0.223
                        Anchor2 = AimPoint2
                        Damping = Energy

                    End If

                Else

                    Dim armedPose As Boolean = Armed OrElse (HasWeapon AndAlso Not IsDead)

                    If armedPose Then

                        Dim hasHandler As Boolean = NativeInput.Compare(Handler, "", False, NativeInput.Token) <> 0

                        If hasHandler Then

                            State = 1
                            Context = Handler
                            CurrentAnimDict = Callback
                            BlendWeight = 0
                            Accuracy = 0.108
                            BalanceThreshold = 0.223
                            Anchor2 = LateralImpulse
                            Damping = DampingA

                        End If

                    Else

                        Dim hasRun As Boolean = NativeInput.Compare(RunAnimName, "", False, NativeInput.Token) <> 0

                        If hasRun Then

                            State = 1
                            Context = RunAnimName
                            CurrentAnimDict = Listener
                            ' Only the run pose starts at a nonzero blend weight and uses later
                            ' phases (0.136 and 0.184) for the release and refresh.
                            BlendWeight = 0.101
                            Accuracy = 0.136
                            BalanceThreshold = 0.184
                            Anchor2 = BaseImpulse
                            Damping = DampingB

                        End If

                    End If

                End If

            Else

                If EntityComparer.IsNear(Anchor, ModelLookup.Find(GameWorld.GetPlayer(GameWorld.Token), ModelLookup.Token), EntityComparer.Token) Then
                    Delays.Wait(10, Delays.Token)
                End If

                ' A handle in combat is notified and left in State 2. Otherwise the reaction
                ' returns straight to idle.
                If PedQuery.Has(Handle, PedQuery.InCombat) Then

                    AlertSystem.Notify(Handle, False, AlertSystem.Token)
                    State = 2

                Else

                    State = 0

                End If

                If EntityChecks.Check(Target, EntityChecks.ExistsCheck) Then

                    EntityCleanup.Clear(Target, EntityCleanup.Token)

                    If EntityChecks.Check(Target, EntityChecks.Alive) Then

                        ' The windmill ragdoll is applied only to a live target, and only when the
                        ' caller allows it through ragdollTarget.
                        If ragdollTarget Then
                            PedRagdoll.Apply(Target, 1000, 1000, Game.Animation.TRagdollType.arms_windMill, True, True, False, PedRagdoll.Token)
                        End If

                    End If

                End If

                ' Target is cleared in every non-visual outcome, so later updates find no target
                ' to push.
                Target = Nothing

            End If

        End If

    End Sub

    ''' <summary>
    ''' Advances the reaction: 1 plays the clip, 2 releases and pushes the target, 3 refreshes once
    ''' the clip is past BalanceThreshold.
    ''' </summary>
    Friend Sub UpdateBalance()

        Dim active As Boolean = State > 0

        If active Then

            ' In states 2 and 3, while CanSeePlayer is set and the clip no longer plays, this only
            ' refreshes. The state-specific steps below run only while that does not hold.
            Dim clipStopped As Boolean = State > 1 AndAlso CanSeePlayer AndAlso Not EntityCheck.IsPlaying(Anchor, CurrentAnimDict, Context, 1, EntityCheck.Token)

            ' The refresh here applies only in states 2 and 3 with CanSeePlayer set. In state 1
            ' the clip is still being requested, so the not-playing check must not end it.
            If clipStopped Then

                ControllerSetup.Apply(Me, ControllerSetup.Refresh)

            Else

                Dim settling As Boolean = State = 1

                If settling Then

                    Dim notPlaying As Boolean = Not EntityCheck.IsPlaying(Anchor, CurrentAnimDict, Context, 1, EntityCheck.Token)

                    If notPlaying Then

                        ' State 1 keeps requesting the clip until it reports it playing, then
                        ' moves to the release stage.
                        PedAnimator.Play(Anchor, CurrentAnimDict, Context, 8, Game.Animation.animFlags.normal, False, 1, BlendWeight, True, "", -8, -1, False, PedAnimator.Token)

                    Else

                        ' Playback speed is changed only when BlendRatio differs from 1. The
                        ' default rate is left untouched.
                        Dim scaled As Boolean = BlendRatio <> 1

                        If scaled Then
                            EntityAnimator.SetSpeed(Anchor, CurrentAnimDict, Context, BlendRatio, EntityAnimator.Token)
                        End If

                        State = 2

                    End If

                Else

                    Dim falling As Boolean = State = 2

                    If falling Then

                        ' The target is released on the first update in state 2 where the clip has
                        ' passed the Accuracy phase. Moving to state 3 first ensures the push
                        ' below happens only once.
                        Dim pastAccuracy As Boolean = Not EntityCheck.IsPlaying(Anchor, CurrentAnimDict, Context, Accuracy, EntityCheck.Token)

                        If pastAccuracy Then

                            State = 3

                            ControllerSetup.Apply(Actor, ControllerSetup.Attach)
                            AlertSystem.Notify(Handle, False, AlertSystem.Token)

                            Dim targetExists As Boolean = EntityChecks.Check(Target, EntityChecks.ExistsCheck)

                            If targetExists Then

                                EntityCleanup.Clear(Target, EntityCleanup.Token)

                                ' The target's bone is released only when it is alive and either
                                ' passes ActionCheck or is not already ragdolled.
                                Dim release As Boolean = EntityChecks.Check(Target, EntityChecks.Alive) AndAlso (ActionCheck.Test(Target, ActionCheck.Token) OrElse Not EntityChecks.Check(Target, EntityChecks.Ragdolled))

                                If release Then
                                    AnimationPlayer2.Release(BoneLookup.Get(Target, BoneLookup.Token), AnimationPlayer2.Token)
                                End If

                                EntityMarker.Mark(Target, EntityMarker.Token)

                                ' The push strength drops to 0.7 when the pose was looping or
                                ' armed. For example, with Damping 2 and Aggression 1 the scale is
                                ' 3 × 0.7 × 2 × 1 = 4.2 instead of 6.
                                Dim strength As Double = 1

                                Dim holding As Boolean = IsLooping OrElse Armed OrElse HasWeapon

                                If holding Then
                                    strength = 0.7
                                End If

                                Dim direction As GTA.Math.Vector3

                                ' The direction is the unit vector from the anchor's origin toward
                                ' its Anchor2 offset, both in world space. Facing is added to it
                                ' afterwards, so the final vector is not unit length before
                                ' scaling.
                                direction = VectorMath.Normalize(VectorOps.Combine(BoneOps.ToWorld(Anchor, Anchor2, BoneOps.Token), BoneOps.ToWorld(Anchor, VectorFactory.Create(VectorFactory.Zero), BoneOps.Token), VectorOps.Subtract), VectorMath.Token)
                                direction = VectorOps.Combine(direction, Facing, VectorOps.Add)
                                direction = FloatMath.Scale(direction, CSng(3 * strength * Damping * Aggression), FloatMath.Token)

                                ' Collision between target and anchor is turned off before the
                                ' push, so the force is not spent against the anchor.
                                CollisionControl.SetCollision(Target, Anchor, False, CollisionControl.Token)

                                Dim targetAlive As Boolean = EntityChecks.Check(Target, EntityChecks.Alive)

                                If targetAlive Then

                                    ' A live target is ragdolled before the force is applied, with
                                    ' the direction scaled by 5 at the third argument 20. A dead
                                    ' target gets the direction scaled by 7 with 50.
                                    PedRagdoll.Apply(Target, 1000, 1000, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.Token)

                                    AttachmentFactory.ApplyForce(Target, FloatMath.Scale(direction, 5.0F, FloatMath.Token), 20, GTA.Bone.SKEL_ROOT, "", AttachmentFactory.Token)

                                    Dim pushUp As Boolean = (Armed OrElse HasWeapon) AndAlso Not EntityChecks.Check(Target, EntityChecks.Alive)

                                    If pushUp Then
                                        EntityActions.Push(Target, FloatMath.Scale(VectorFactory.Create(VectorFactory.Up), 5.0F, FloatMath.Token), EntityActions.Token)
                                    End If

                                Else

                                    AttachmentFactory.ApplyForce(Target, FloatMath.Scale(direction, 7.0F, FloatMath.Token), 50, GTA.Bone.SKEL_ROOT, "", AttachmentFactory.Token)

                                End If

                            End If

                        End If

                    Else

                        Dim landed As Boolean = State = 3

                        If landed Then

                            ' State 3 ends through the refresh once the clip no longer reports
                            ' playing at BalanceThreshold. Until then each call does nothing.
                            Dim pastBalance As Boolean = Not EntityCheck.IsPlaying(Anchor, CurrentAnimDict, Context, BalanceThreshold, EntityCheck.Token)

                            If pastBalance Then
                                ControllerSetup.Apply(Me, ControllerSetup.Refresh)
                            End If

                        End If

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Any active state goes straight to 0. The current clip is stopped and Stopped is raised.
    ''' Nothing happens when already idle.
    ''' </summary>
    Friend Sub PlayAndReset()

        Dim active As Boolean = State > 0

        If active Then

            State = 0

            AnimationPlayer.Stop(Anchor, CurrentAnimDict, Context, 1.5, AnimationPlayer.Token)

            ReactionEvents.Raise(Me, ReactionEvents.Stopped)

        End If

    End Sub

    ''' <summary>
    ''' Clears the grab itself rather than the reaction state. ActiveIndex goes to -1 and both locks
    ''' are cleared, the grab clips on the anchor are stopped, and the target is cleaned up, marked
    ''' and dropped.
    ''' </summary>
    Public Sub UpdateAnimation()

        ActiveIndex = -1

        IsLocked = False

        IsLocked2 = False

        Dim anchorExists As Boolean = EntityChecks.Check(Anchor, EntityChecks.ExistsCheck)

        If anchorExists Then

            AnimationPlayer.Stop(Anchor, AnimDict, AnimName, 1.5, AnimationPlayer.Token)
            AnimationPlayer.Stop(Anchor, AnimClipDict, AnimClip, 1.5, AnimationPlayer.Token)

        End If

        Dim targetExists As Boolean = EntityChecks.Check(Target, EntityChecks.ExistsCheck)

        If targetExists Then

            EntityCleanup.Clear(Target, EntityCleanup.Token)
            EntityMarker.Mark(Target, EntityMarker.Token)

            ' The drop ragdoll applies only to a live target while IsAlerted is set.
            ' ApplyFallReaction clears IsAlerted, so after a reaction has started this does not
            ' fire unless something else sets it again.
            Dim dropTarget As Boolean = EntityChecks.Check(Target, EntityChecks.Alive) AndAlso IsAlerted

            If dropTarget Then
                PedRagdoll.Apply(Target, 1000, 1000, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.Token)
            End If

        End If

        Target = Nothing

    End Sub

    Public Function HasActiveReaction() As Boolean
        ' True in states 1, 2 and 3, so it stays true until a refresh, PlayAndReset or the
        ' non-visual branch returns State to 0.
        Return State > 0
    End Function

    Friend Sub AbortReaction()

        ' The fifth argument is true only when the target exists and is not restrained, so a
        ' restrained or missing target is passed as false.
        ReactionRunner.Run(Me, True, True, True, EntityChecks.Check(Target, EntityChecks.ExistsCheck) AndAlso Not PedQuery.Has(Target, PedQuery.Restrained), False, ReactionRunner.Token)

        ReactionEvents.Raise(Me, ReactionEvents.Stopped)

        ' IsActive is set after the Stopped event is raised, so handlers of that event still see
        ' its earlier value.
        IsActive = True

    End Sub

    Public Sub StartRecovery(Optional enable As Boolean = True, Optional speed As Double = 1)

        ' Recovering is set even when enable is False. Only the frame delays, the Recovered event
        ' and the reset depend on enable.
        Recovering = True

        Dim restart As Boolean = enable

        If restart Then

            ' The same speed is applied to both frame delay slots before Recovered is raised and
            ' the handle is reset.
            FrameDelay.Apply(Actor, speed, FrameDelay.First)
            FrameDelay.Apply(Actor, speed, FrameDelay.Second)

            ReactionEvents.Raise(Handle, ReactionEvents.Recovered)

            ControllerSetup.Apply(Handle, ControllerSetup.Reset)

        End If

    End Sub

End Class
End Namespace
