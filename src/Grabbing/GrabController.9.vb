' Manages grabbing for a game script. The partial GrabController checks and applies a hold,
' attaches the held entity to a bone of Anchor at a summed offset, and eases Anchor toward a goal
' position. The nested GrabController2 tracks progress in a byte level: carry sets it to 1,
' UpdateGrabState runs each frame and raises it to 2 once the target is close, and
' ReleaseWithRagdoll clears it to 0. The per-frame update and PushAway pass releases to Dispatcher
' with ReleaseCall instead of clearing the level themselves. GrabAnimator stores the requested
' animation and picks the one to use now from its owner's cover flag, enabled flag and _waitUntil
' time.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Grabbing
Partial Public Class GrabController


#Region "Obj/Ped"
    ''' <summary>
    ''' Returns True only when the held entity exists and _currentState is 0. If the held entity is
    ''' missing while the state is 0, the state moves to 1, so later calls return False even after
    ''' the entity exists again. Passing apply False makes this a check with no side effects.
    ''' Passing apply True also sets up animation, hotkeys and the controller.
    ''' </summary>
    Public Function ValidateGrab(ByVal apply As Boolean) As Boolean
        Dim heldMissing As Boolean = Not EntityChecks.Test(CType(_heldEntity, Entity), EntityChecks.ExistsCheck)
        If heldMissing Then
            Dim isIdle As Boolean = (_currentState = 0)
            If isIdle Then
                _currentState = 1
            End If
            Return False
        End If

        Dim stillIdle As Boolean = (_currentState = 0)
        If Not stillIdle Then Return False

        If Not apply Then Return True

        AnimationControl.SetState(_heldEntity, False, AnimationControl.HeldState)
        HotkeyBinder.Bind(_heldEntity, 0, HotkeyBinder.BindCall)

        ' Target is optional here, and its held state is set only when it exists. The held
        ' entity's setup above runs in either case.
        Dim targetExists As Boolean = EntityChecks.Test(CType(Target, Entity), EntityChecks.ExistsCheck)
        If targetExists Then
            AnimationControl.SetState(Target, True, AnimationControl.HeldState)
        End If

        ControllerSetup.Setup(Me, ControllerSetup.SetupCall)

        '-- FInit
        Return True
    End Function
#End Region

#Region "Ped/Obj"
    ''' <summary>
    ''' Does nothing unless the held entity exists. The attach offset is BasePosition2 +
    ''' (PositionOffset if Target passes ReadyCheck, else AltOffset) + CoverPoint, with zero
    ''' rotation, on the GrabBone of Anchor cast to a Ped.
    ''' </summary>
    Public Sub ApplyHold()
        Dim heldExists As Boolean = EntityChecks.Test(CType(_heldEntity, Entity), EntityChecks.ExistsCheck)

        If False = heldExists Then Exit Sub
        Dim targetReady As Boolean = EntityChecks.Test(CType(Target, Entity), EntityChecks.ReadyCheck)
        If targetReady Then
            EntityAttacher.Attach(_heldEntity, CType(Anchor, Entity), BoneLookup2.GetBoneIndex(CType(Anchor, Ped), CInt(GrabBone), BoneLookup2.BoneIndexCall), _
                VectorOps.Combine(VectorOps.Combine(BasePosition2, PositionOffset, VectorOps.Add), CoverPoint, VectorOps.Add), _
                VectorFactory.Create(VectorFactory.ZeroCall), EntityAttacher.AttachCall)
            Exit Sub
        End If

        EntityAttacher.Attach(_heldEntity, CType(Anchor, Entity), BoneLookup2.GetBoneIndex(CType(Anchor, Ped), CInt(GrabBone), BoneLookup2.BoneIndexCall), _
            VectorOps.Combine(VectorOps.Combine(BasePosition2, AltOffset, VectorOps.Add), CoverPoint, VectorOps.Add), _
            VectorFactory.Create(VectorFactory.ZeroCall), EntityAttacher.AttachCall)
    End Sub
#End Region


#Region "HoldPos"
    ''' <summary>
    ''' Moves Anchor 10% of the way toward goal, scaled by adj. For example, with current (0,0,5),
    ''' goal (10,0,4), flatten True and adj 1, goal becomes (10,0,0), the step is (1,0,-0.5) and the
    ''' new position is (1,0,4.5). Flattening zeroes the goal's Z rather than keeping the current
    ''' height, so Z is drawn toward 0.
    ''' </summary>
    Friend Sub ApplyDirectionalForce(ByVal goal As Vector3, Optional ByVal flatten As Boolean = False, Optional ByVal adj As Double = 1.0)
        Dim current As Vector3

        If flatten Then
            goal.Z = 0.0F
        End If

        current = VectorMath.Copy(EntityPosition.Read(Anchor, EntityPosition.CoordsCall), VectorMath.CopyCall)
        current = VectorOps.Combine(current, FloatMath.Scale(FloatMath.Scale(VectorOps.Combine(goal, current, VectorOps.Subtract), 0.1F, FloatMath.ScaleCall), CSng(adj), FloatMath.ScaleCall), VectorOps.Add)

        AttachUtil.Place(CType(Anchor, Entity), NativeLerp.Apply(current, 0.0, NativeLerp.ApplyCall), 0, True, AttachUtil.PlaceCall)
    End Sub
#End Region


    ''' <summary>
    ''' Per-grab state for one GrabController session, advanced each frame by UpdateGrabState.
    ''' </summary>
    Public Class GrabController2


#Region "AddVars"
        ''' <summary>
        ''' This code sets only levels 0, 1 and 2. Level 10 is tested by CanIncreaseGrab and
        ''' UpdateGrabState.
        ''' </summary>
        Dim _grabLevel As Byte '[0]NoGrab [1] Grab [2] FullGrab [10]HoldDone
        Public LastGrabTime As DateTime
        ''' <summary>
        ''' Holds the GrabController passed to New, and the getters cast it back on each use.
        ''' </summary>
        Dim _session As Object

        ''' <summary>
        ''' When set, UpdateGrabState skips one frame and clears the flag.
        ''' </summary>
        Public IsAnimating As Boolean
        ''' <summary>
        ''' When set, level 1 skips the distance check and promotes to level 2 on the next update.
        ''' ReleaseWithRagdoll clears it.
        ''' </summary>
        Public IsLocked As Boolean
#End Region


#Region "MainVars"
        Public Function IsGrabbed() As Boolean
            Return (_grabLevel > 0)
        End Function

        Friend Function GetGrabbedPed() As Ped
            Return CType(CType(_session, GrabController).Anchor, Ped)
        End Function

        Friend Function GetGrabbedEntity() As Entity
            Return CType(CType(_session, GrabController).Target, Entity)
        End Function
#End Region


#Region "Init"
        Public Sub New(ByVal script As GrabController)
            '-- Create
            _grabLevel = 0
            _session = script

            IsAnimating = False
            IsLocked = False
        End Sub
#End Region


#Region "Carry"
        ''' <summary>
        ''' True for levels 1 through 9, so it is False both when not grabbing and at level 10.
        ''' </summary>
        Public Function CanIncreaseGrab() As Boolean
            Return (_grabLevel > 0 AndAlso _grabLevel < 10)
        End Function


        ''' <summary>
        ''' True for levels 2 and 10.
        ''' </summary>
        Public Function HasStrongGrab() As Boolean
            Return (_grabLevel > 1)
        End Function


        ''' <summary>
        ''' Does nothing if a grab is already active. If the target fails ReadyCheck, it throws and
        ''' the level stays at 0. Otherwise it starts at level 1 and stamps LastGrabTime.
        ''' </summary>
        Public Sub carry()

            If _grabLevel > 0 Then
                Exit Sub
            End If

            If Not EntityChecks.Test(EntityLookup.Get(Me, EntityLookup.TargetCall), EntityChecks.ReadyCheck) Then
                Throw New Exception(HashLookup.GetString(80758, HashLookup.StringCall))
            End If

            _grabLevel = 1
            LastGrabTime = Clock.GetTime(Clock.NowCall)
        End Sub

#End Region

#Region "Drop"
        ''' <summary>
        ''' Only levels 1 to 9 dispatch a release here. Level 10 is released by UpdateGrabState
        ''' instead.
        ''' </summary>
        Public Sub PushAway(Optional ByVal ragdoll As Boolean = False)
            If _grabLevel <= 0 Then Exit Sub
            If CanIncreaseGrab() = False Then Exit Sub

            Dispatcher.Run(Me, ragdoll, Dispatcher.ReleaseCall)
        End Sub
#End Region

#Region "Drop"
        ''' <summary>
        ''' The level and lock are cleared, and the reset is dispatched, before the target existence
        ''' check. This returns the controller to the no-grab state even when the target has
        ''' vanished. Cleanup and the push apply only to an existing target.
        ''' </summary>
        Public Sub ReleaseWithRagdoll(Optional ByVal ragdoll As Boolean = False)
            If Not (_grabLevel > 0) Then Exit Sub

            _grabLevel = 0
            IsLocked = False

            ActionDispatcher.Run(Me, ActionDispatcher.ResetCall)

            Dim targetExists As Boolean = EntityChecks.Test(EntityLookup.Get(Me, EntityLookup.TargetCall), EntityChecks.ExistsCheck)
            If Not targetExists Then Exit Sub

            ActionDispatcher.Run(Me, ActionDispatcher.CleanupCall)

            ' For a target that passes EntityFilter against the ped from ModelLookup, it toggles
            ' the release state on, cleans the target, toggles the state off, then sets a velocity
            ' along the direction of that ped's heading.
            Dim matches As Boolean = EntityFilter.Matches(EntityLookup.Get(Me, EntityLookup.TargetCall), ModelLookup.Get(Me, ModelLookup.PedCall), EntityFilter.MatchCall)
            If matches Then
                AnimationControl.SetState(EntityLookup.Get(Me, EntityLookup.TargetCall), True, AnimationControl.ReleaseState)
                EntityCleanup.Clean(EntityLookup.Get(Me, EntityLookup.TargetCall), EntityCleanup.CleanCall)
                AnimationControl.SetState(EntityLookup.Get(Me, EntityLookup.TargetCall), False, AnimationControl.ReleaseState)
                EntityActions.ApplyVelocity(EntityLookup.Get(Me, EntityLookup.TargetCall), GeometryHelper.Direction(HeadingGetter.GetHeading(ModelLookup.Get(Me, ModelLookup.PedCall), HeadingGetter.HeadingCall), GeometryHelper.DirectionCall), EntityActions.VelocityCall)
            End If

            ' Ragdoll runs whenever it is requested and the target exists, whether or not the
            ' filter matched.
            If ragdoll Then
                PedRagdoll.Apply(CType(EntityLookup.Get(Me, EntityLookup.TargetCall), Ped), 1000, 1000, Game.Animation.TRagdollType.arms_windMill, True, True, False, PedRagdoll.ApplyCall)
            End If
        End Sub
#End Region

#Region "Visual"
        ''' <summary>
        ''' Uses the same animation pair that level 2 plays and pins on the player ped.
        ''' </summary>
        Public Sub ShowPromptMessage()
            AnimationPlayer.Run(ModelLookup.Get(Me, ModelLookup.PedCall), HashLookup.GetString(80820, HashLookup.StringCall), HashLookup.GetString(80874, HashLookup.StringCall), 1.5, AnimationPlayer.RunCall)
        End Sub
#End Region


#Region "LoopNoGrab"
        ''' <summary>
        ''' Plays only when the target both exists and passes ReadyCheck. This is the same pair that
        ''' level 2 uses for the target.
        ''' </summary>
        Public Sub ShowSecondaryPrompt()
            Dim ready As Boolean = EntityChecks.Test(EntityLookup.Get(Me, EntityLookup.TargetCall), EntityChecks.ExistsCheck) AndAlso EntityChecks.Test(EntityLookup.Get(Me, EntityLookup.TargetCall), EntityChecks.ReadyCheck)

            If ready Then
                AnimationPlayer.Run(CType(EntityLookup.Get(Me, EntityLookup.TargetCall), Ped), HashLookup.GetString(80908, HashLookup.StringCall), HashLookup.GetString(80994, HashLookup.StringCall), 1.5, AnimationPlayer.RunCall)
            End If
        End Sub
#End Region


#Region "SpecialGrabEachFrame"
        ''' <summary>
        ''' Per-frame grab state machine. Each branch ends with Exit Sub, so at most one level is
        ''' handled per call and a promotion to 2 takes effect on the next frame.
        ''' </summary>
        Public Sub UpdateGrabState()
            Dim grabbing As Boolean = (_grabLevel > 0)
            If Not grabbing Then Exit Sub

            If IsAnimating Then
                IsAnimating = False
                Exit Sub
            End If

            ' A vanished target dispatches a release and stops here.
            Dim targetMissing As Boolean = Not EntityChecks.Test(EntityLookup.Get(Me, EntityLookup.TargetCall), EntityChecks.ExistsCheck)
            If targetMissing Then
                Dispatcher.Run(Me, False, Dispatcher.ReleaseCall)
                Exit Sub
            End If

            ' Unlike the missing-target case, execution continues to the level handling in the
            ' same frame after this dispatch.
            Dim notAllowed As Boolean = Not ActionCheck.Test(EntityLookup.Get(Me, EntityLookup.TargetCall), ActionCheck.TestCall)
            If notAllowed Then
                Dispatcher.Run(Me, False, Dispatcher.ReleaseCall)
            End If

            ' When not locked, a target farther than 1.5 makes the player ped get a velocity of 5
            ' times the offset toward it. For example, with the target at (3,0,0) and the player
            ' at the origin, the distance is 3 and the velocity is (15,0,0). Within 1.5, the level
            ' becomes 2 and LastGrabTime is restamped.
            If _grabLevel = 1 Then
                Dim tooFar As Boolean
                If IsLocked Then
                    tooFar = False
                Else
                    Dim playerPos As Vector3 = EntityPosition.Read(ModelLookup.Get(Me, ModelLookup.PedCall), EntityPosition.PositionCall)
                    tooFar = VectorDistance.Measure(playerPos, EntityPosition.Read(EntityLookup.Get(Me, EntityLookup.TargetCall), EntityPosition.PositionCall), VectorDistance.MeasureCall) > 1.5
                End If

                If tooFar Then
                    EntityActions.ApplyVelocity(ModelLookup.Get(Me, ModelLookup.PedCall), FloatMath.Scale(VectorOps.Combine(EntityPosition.Read(EntityLookup.Get(Me, EntityLookup.TargetCall), EntityPosition.PositionCall), EntityPosition.Read(ModelLookup.Get(Me, ModelLookup.PedCall), EntityPosition.PositionCall), VectorOps.Subtract), 5.0F, FloatMath.ScaleCall), EntityActions.VelocityCall)
                    Exit Sub
                End If

                _grabLevel = 2
                LastGrabTime = Clock.GetTime(Clock.NowCall)
                Exit Sub
            End If

            ' Each frame it starts each animation if it is not playing, otherwise pins its time:
            ' 0.37 for the player and 0.395457398891449 for the target. Both peds therefore hold a
            ' fixed pose.
            If _grabLevel = 2 Then
                Dim playerIdle As Boolean = Not EntityCheck.IsPlaying(ModelLookup.Get(Me, ModelLookup.PedCall), HashLookup.GetString(80820, HashLookup.StringCall), HashLookup.GetString(80874, HashLookup.StringCall), 1.0, EntityCheck.PlayingCall)
                If playerIdle Then
                    PedAnimator.Play(ModelLookup.Get(Me, ModelLookup.PedCall), HashLookup.GetString(80820, HashLookup.StringCall), HashLookup.GetString(80874, HashLookup.StringCall), 8.0, CType(48, Game.Animation.animFlags), False, 1.0, 0.37, True, "", -8.0, -1, False, PedAnimator.PlayCall)
                Else
                    EntityAnimator.SetTime(ModelLookup.Get(Me, ModelLookup.PedCall), HashLookup.GetString(80820, HashLookup.StringCall), HashLookup.GetString(80874, HashLookup.StringCall), 0.37, EntityAnimator.SetTimeCall)
                End If

                Dim targetIdle As Boolean = Not EntityCheck.IsPlaying(EntityLookup.Get(Me, EntityLookup.TargetCall), HashLookup.GetString(80908, HashLookup.StringCall), HashLookup.GetString(80994, HashLookup.StringCall), 1.0, EntityCheck.PlayingCall)
                If targetIdle Then
                    PedAnimator.Play(CType(EntityLookup.Get(Me, EntityLookup.TargetCall), Ped), HashLookup.GetString(80908, HashLookup.StringCall), HashLookup.GetString(80994, HashLookup.StringCall), 8.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.395457398891449, True, "", -8.0, -1, False, PedAnimator.PlayCall)
                Else
                    EntityAnimator.SetTime(EntityLookup.Get(Me, EntityLookup.TargetCall), HashLookup.GetString(80908, HashLookup.StringCall), HashLookup.GetString(80994, HashLookup.StringCall), 0.395457398891449, EntityAnimator.SetTimeCall)
                End If

                ' If the target is already attached, its frozen state is switched off and back on.
                ' Otherwise it is attached to the player's SKEL_Spine2 bone at the fixed offset
                ' and rotation shown.
                Dim attached As Boolean = EntityChecks.Test(EntityLookup.Get(Me, EntityLookup.TargetCall), EntityChecks.AttachedCheck)
                If attached Then
                    AnimationControl.SetState(CType(EntityLookup.Get(Me, EntityLookup.TargetCall), Ped), False, AnimationControl.FrozenState)
                    AnimationControl.SetState(CType(EntityLookup.Get(Me, EntityLookup.TargetCall), Ped), True, AnimationControl.FrozenState)
                Else
                    EntityLinker.Attach(EntityLookup.Get(Me, EntityLookup.TargetCall), ModelLookup.Get(Me, ModelLookup.PedCall), 0, _
                        BoneIndexer.GetIndex(ModelLookup.Get(Me, ModelLookup.PedCall), Bone.SKEL_Spine2, BoneIndexer.IndexCall), _
                        New Vector3(0.0932F, 0.2623F, -0.0999F), New Vector3(41.0F, 95.0F, 32.0F), _
                        False, False, False, True, True, False, EntityLinker.AttachCall)
                End If
                Exit Sub
            End If

            If _grabLevel = 10 Then
                Dispatcher.Run(Me, False, Dispatcher.ReleaseCall)
            End If
        End Sub
#End Region

    End Class


    Partial Public Class GrabAnimator

        ''' <summary>
        ''' The owning GrabController, cast on each access to read Target, HasCover, IsEnabled and
        ''' _waitUntil.
        ''' </summary>
        Dim _owner As Object

        Dim _animStartTime As DateTime

        Dim _animHandle As Object
        Dim _grabAnimTask As Object
        Dim _bodyEffect As Object

        Public LastAnimTime As DateTime


#Region "SetGrabAnimation"
        ''' <summary>
        ''' Records the requested animation and started flag, then stops any running handle and sets
        ''' it to Nothing so it is not stopped again.
        ''' </summary>
        Public Sub StartGrabAnim(ByVal anim As TGrabAnim, ByVal started As Boolean)

            CurrentAnim = anim

            _grabStarted = started


            If _animHandle IsNot Nothing Then
                AnimHandleControl.Stop(_animHandle, ModelLookup.Get(Me, ModelLookup.OwnerCall), 1.0, AnimHandleControl.StopCall)
                _animHandle = Nothing
            End If

        End Sub
#End Region


#Region "GetAnimNow"
        ''' <summary>
        ''' Once the grab has started, it returns oneHandOnRightSide if the owner has cover, is
        ''' enabled, or is less than 500 ms past _waitUntil. A future _waitUntil gives a negative
        ''' elapsed time and also counts. For example, 200 ms past gives right side, while 800 ms
        ''' past without cover returns CurrentAnim. Before the grab starts, cover gives oneHand.
        ''' </summary>
        Friend Function ChooseGrabAnim() As TGrabAnim

            Dim rightSide As Boolean
            If _grabStarted Then
                If CType(_owner, GrabController).HasCover OrElse CType(_owner, GrabController).IsEnabled Then
                    rightSide = True
                Else
                    Dim current As DateTime = Clock.GetTime(Clock.NowCall)
                    Dim elapsed As TimeSpan = TimeMath.Subtract(current, CType(_owner, GrabController)._waitUntil, TimeMath.SubtractCall)
                    rightSide = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.MillisecondsCall) < 500
                End If
            End If

            If rightSide Then
                Return TGrabAnim.oneHandOnRightSide
            End If

            If CType(_owner, GrabController).HasCover Then
                Return TGrabAnim.oneHand
            End If

            Return CurrentAnim
        End Function
#End Region


#Region "GetAnimNow"
        ''' <summary>
        ''' Reads Target from the owning GrabController.
        ''' </summary>
        Public Function GetTargetEntity() As Entity
            Return CType(CType(_owner, GrabController).Target, Entity)
        End Function
#End Region

    End Class

End Class
End Namespace
