' Drives a grab through a stage counter, _animStage, that runs from 0 to 4. UpdateGrabState, or a
' pending _isReady flag, moves it from 0 to 1. ProcessGrabFrame then advances it at most one step
' per call and ends the action when a check fails or a time limit passes. UpdateHandPlacement runs
' beside it and either takes a non-attach path that can set _isReady, or attaches the character to
' the target's right-hand IK bone. Both methods share timestamps and flags with the owning
' GrabController, and ProcessGrabFrame clears IsGrabActive and IsEnabled at the end of every call
' that does not return early.
Imports GTA
Imports GTA.Math

Namespace Grabbing
    Partial Public Class GrabController
        Partial Public Class GrabAnimator
#Region "Vars"
            ''' <summary>
            ''' Grab progress: 0 is idle, 1 is started, 2 waits on StateQuery, 3 builds and plays
            ''' the grab animation, and 4 is holding. CanStartGrab, IsGrabStageAdvanced and
            ''' ProcessGrabFrame compare against these bounds, so any new stage must keep this
            ''' order.
            ''' </summary>
            Private _animStage As Byte = 0
            Private _grabStarted As Boolean = True
            Public CurrentAnim As TGrabAnim = TGrabAnim.oneHand
            ''' <summary>
            ''' A one-frame signal. ProcessGrabFrame stamps the owner's LastCheckTime while it is
            ''' True and then clears it, and UpdateHandPlacement turns it into _isReady.
            ''' </summary>
            Public IsGrabActive As Boolean = False
            ''' <summary>
            ''' Handoff between the two per-frame methods: UpdateHandPlacement sets it, and
            ''' ProcessGrabFrame clears it when it starts stage 1 from 0, so one request starts one
            ''' grab.
            ''' </summary>
            Private _isReady As Boolean = False
            ''' <summary>
            ''' Eased offset for oneHandOnRightSide. It starts equal to the target chosen when the
            ''' probe hits, so it only drifts once the other target is picked.
            ''' </summary>
            Private _anchorPoint As Vector3 = New Vector3(0.32F, -0.48F, -0.19F)
            ''' <summary>
            ''' Target that _anchorPoint eases toward; UpdateHandPlacement picks it again on every
            ''' call.
            ''' </summary>
            Private _handOffsetEnd As Vector3 = New Vector3()
            ''' <summary>
            ''' Second eased vector, paired with _handTarget the same way _anchorPoint is paired
            ''' with _handOffsetEnd.
            ''' </summary>
            Private _anchorOffset As Vector3 = New Vector3(195, 120, 0)
            Private _handTarget As Vector3 = New Vector3()
            Private _isCarrying As Boolean = False
#End Region

#Region "Constructor"
            ''' <summary>
            ''' FindTargetPed and the per-frame methods dereference the stored owner, so it must not
            ''' be Nothing.
            ''' </summary>
            Public Sub New(owner As GrabController)
                _owner = owner
            End Sub
#End Region

#Region "Methods"
            ''' <summary>
            ''' DirectCast throws InvalidCastException when Anchor holds an object that is not a
            ''' Ped, while Nothing passes through as Nothing.
            ''' </summary>
            Friend Function FindTargetPed() As Ped
                Return DirectCast(DirectCast(_owner, GrabController).Anchor, Ped)
            End Function

            ''' <summary>
            ''' Stage 0 always gives False. When IsGrabDead is False, stage 4 is also excluded:
            ''' stage 4 gives False, but with IsGrabDead True it gives True.
            ''' </summary>
            Public Function CanStartGrab(IsGrabDead As Boolean) As Boolean
                Return _animStage > 0 AndAlso If(Not IsGrabDead, _animStage < 4, True)
            End Function

            ''' <summary>
            ''' True only in stages 3 and 4.
            ''' </summary>
            Public Function IsGrabStageAdvanced() As Boolean
                Return _animStage > 2
            End Function

            ''' <summary>
            ''' Explicit start that throws when the Secondary check on the character fails, rather
            ''' than staying idle. It does nothing once a grab is past stage 0.
            ''' </summary>
            Public Sub UpdateGrabState()
                If _animStage = 0 Then
                    If Not EntityChecks.Invoke(PedAccess.Invoke(Me, PedAccess.Character), EntityChecks.Secondary) Then
                        Throw New Exception(HashLookup.Invoke(81030, HashLookup.Table))
                    End If
                    _animStage = 1
                    ' This start time feeds the 2000 ms limit in ProcessGrabFrame.
                    _animStartTime = Clock.Invoke(Clock.CurrentTime)
                End If
            End Sub

            Public Sub ProcessGrabFrame()
                ' Deferred start, requested by UpdateHandPlacement.
                If _animStage = 0 AndAlso _isReady Then
                    _animStage = 1
                    _isReady = False
                    _animStartTime = Clock.Invoke(Clock.CurrentTime)
                End If
                If _animStage > 0 Then
                    ' A failed Primary check ends the action at any stage and returns before the
                    ' bookkeeping at the end, so IsGrabActive and IsEnabled stay as they were.
                    If Not EntityChecks.Invoke(PedAccess.Invoke(Me, PedAccess.Character), EntityChecks.Primary) Then
                        ActionInvoker.Invoke(Me, ActionInvoker.EndAction)
                        Return
                    End If
                    ' Stages 1 and 2 end after 2000 ms. Stage 1 resets _animStartTime as it moves
                    ' to stage 2, so the limit in practice counts from the start of stage 2.
                    If Not (_animStage > 2) Then
                        If _animStage < 3 Then
                            If TimeSpanMath.Invoke(TimeMath.Invoke(Clock.Invoke(Clock.CurrentTime), _animStartTime, TimeMath.Difference), TimeSpanMath.TotalMillisecondsSlot) > 2000 Then
                                ActionInvoker.Invoke(Me, ActionInvoker.EndAction)
                                Return
                            End If
                        End If
                    End If
                    ' In stages 2 and 3, each frame applies a force through the owner along a
                    ' direction built from the difference between the character's and the target's
                    ' positions.
                    If _animStage > 1 AndAlso _animStage < 4 Then
                        PedEffects.Invoke(_owner, VectorMath.Invoke(VectorOps.Invoke(EntityPosition.Invoke(PedAccess.Invoke(Me, PedAccess.Character), EntityPosition.Position), EntityPosition.Invoke(ModelLookup.Invoke(Me, ModelLookup.Target), EntityPosition.Position), VectorOps.Subtract), VectorMath.Direction), False, 1.0, PedEffects.DirectionalForce)
                    End If
                    If _animStage = 1 Then
                        _animStartTime = Clock.Invoke(Clock.CurrentTime)
                        _animStage = 2
                    ElseIf _animStage = 2 Then
                        If StateQuery.Invoke(Me, StateQuery.Current) Then
                            _animStage = 3
                        End If
                    ElseIf _animStage = 3 Then
                        StateQuery.Invoke(Me, StateQuery.Current)
                        ' Stage 3 takes two calls. The first only builds the upper-body animation
                        ' data. The next plays it when the owner is interruptible, plays a sound
                        ' and moves to stage 4.
                        If _grabAnimTask Is Nothing Then
                            _grabAnimTask = New Global.Game.Animation.RagdollData(DirectCast(PedAccess.Invoke(Me, PedAccess.Character), Ped), HashLookup.Invoke(15806, HashLookup.Table), HashLookup.Invoke(81098, HashLookup.Table), Global.Game.Animation.animFlags.upperBody Or Global.Game.Animation.animFlags.secondary, 1.0, 0.31499183177948, "", 1.0, 0.001)
                        Else
                            If DirectCast(_owner, GrabController).IsInterruptible Then
                                AnimationTask.Invoke(_grabAnimTask, DirectCast(PedAccess.Invoke(Me, PedAccess.Character), Ped), 0.32437202692031886, 0.330991864204407, 0.0001, 0.01, AnimationTask.Play)
                            End If
                            _animStage = 4
                            EntitySound.Invoke(-1, HashLookup.Invoke(45594, HashLookup.Table), PedAccess.Invoke(Me, PedAccess.Character), HashLookup.Invoke(45626, HashLookup.Table), EntitySound.Play)
                            ActionInvoker.Invoke(Me, ActionInvoker.NextAction)
                        End If
                    ElseIf _animStage = 4 Then
                        StateQuery.Invoke(Me, StateQuery.Current)
                        ' Stage 4 replays the same animation data at speed 4.0 on every frame. The
                        ' second animation is built on the first successful play, and it only
                        ' plays on a later frame once the Visibility check passes.
                        DirectCast(_grabAnimTask, Global.Game.Animation.RagdollData).Speed = 4.0
                        If DirectCast(_owner, GrabController).IsInterruptible AndAlso AnimationTask.Invoke(_grabAnimTask, DirectCast(PedAccess.Invoke(Me, PedAccess.Character), Ped), 0.32437202692031886, 0.330991864204407, 0.0001, 0.01, AnimationTask.Play) Then
                            If _bodyEffect Is Nothing Then
                                _bodyEffect = New Global.Game.Animation.RagdollData(DirectCast(PedAccess.Invoke(Me, PedAccess.Character), Ped), HashLookup.Invoke(12994, HashLookup.Table), HashLookup.Invoke(48406, HashLookup.Table), Global.Game.Animation.animFlags.unk2_air, 0.5, 0.0, "", 1.0, 0.001)
                            ElseIf Visibility.Invoke(_bodyEffect, DirectCast(PedAccess.Invoke(Me, PedAccess.Character), Ped), Visibility.Check) Then
                                AnimationEffect.Invoke(_bodyEffect, DirectCast(PedAccess.Invoke(Me, PedAccess.Character), Ped), 0.5, AnimationEffect.Play)
                            End If
                        End If
                        ' Holding ends only when the character fails the filter against both the
                        ' target and a held entity that passes the Primary check, and more than
                        ' 500 ms have passed since LastCheckTime. Because IsGrabActive refreshes
                        ' LastCheckTime, the grab lasts as long as that signal keeps arriving at
                        ' least every 500 ms.
                        If Not EntityFilter.Invoke(PedAccess.Invoke(Me, PedAccess.Character), ModelLookup.Invoke(Me, ModelLookup.Target), EntityFilter.Compare) AndAlso Not (EntityChecks.Invoke(DirectCast(DirectCast(_owner, GrabController)._heldEntity, Entity), EntityChecks.Primary) AndAlso EntityFilter.Invoke(PedAccess.Invoke(Me, PedAccess.Character), DirectCast(DirectCast(_owner, GrabController)._heldEntity, Entity), EntityFilter.Compare)) AndAlso TimeSpanMath.Invoke(TimeMath.Invoke(Clock.Invoke(Clock.CurrentTime), DirectCast(_owner, GrabController).LastCheckTime, TimeMath.Difference), TimeSpanMath.TotalMillisecondsSlot) > 500 Then
                            ActionInvoker.Invoke(Me, ActionInvoker.EndAction)
                            Return
                        Else
                            ActionInvoker.Invoke(Me, ActionInvoker.NextAction)
                        End If
                    End If
                End If
                ' End-of-frame reset. When IsEnabled was set, the moment it drops is stored in the
                ' owner's _waitUntil.
                If IsGrabActive Then
                    DirectCast(_owner, GrabController).LastCheckTime = Clock.Invoke(Clock.CurrentTime)
                End If
                IsGrabActive = False
                If DirectCast(_owner, GrabController).IsEnabled Then
                    DirectCast(_owner, GrabController)._waitUntil = Clock.Invoke(Clock.CurrentTime)
                End If
                DirectCast(_owner, GrabController).IsEnabled = False
            End Sub

            Public Sub UpdateHandPlacement()
                ' While the owner is running and the current time minus Deadline is under 400 ms,
                ' which includes any time before Deadline, LastAnimTime is kept current. This
                ' holds the 100 ms window below open.
                If ActionRunner.Invoke(_owner, ActionRunner.OwnerRunning) AndAlso TimeSpanMath.Invoke(TimeMath.Invoke(Clock.Invoke(Clock.CurrentTime), DirectCast(_owner, GrabController).Deadline, TimeMath.Difference), TimeSpanMath.TotalMillisecondsSlot) < 400 Then
                    LastAnimTime = Clock.Invoke(Clock.CurrentTime)
                End If
                Dim recentlyAnimated As Boolean = False
                ' Inside the 100 ms window the character is ragdolled on every call, and the
                ' clear-and-play step further down is skipped.
                If TimeSpanMath.Invoke(TimeMath.Invoke(Clock.Invoke(Clock.CurrentTime), LastAnimTime, TimeMath.Difference), TimeSpanMath.TotalMillisecondsSlot) < 100 Then
                    recentlyAnimated = True
                    PedRagdoll.Invoke(DirectCast(PedAccess.Invoke(Me, PedAccess.Character), Ped), 1000, 1000, Global.Game.Animation.TRagdollType.Unchanged, True, True, False, PedRagdoll.ApplySlot)
                End If
                ' Three conditions send the call away from attaching: the Tertiary check passes,
                ' the action is inactive, or a grab signal arrived this frame.
                If EntityChecks.Invoke(PedAccess.Invoke(Me, PedAccess.Character), EntityChecks.Tertiary) OrElse Not ActionCheck.Invoke(PedAccess.Invoke(Me, PedAccess.Character), ActionCheck.IsActive) OrElse IsGrabActive Then
                    If IsGrabActive Then
                        _isReady = True
                    End If
                    If Not ActionCheck.Invoke(PedAccess.Invoke(Me, PedAccess.Character), ActionCheck.IsActive) Then
                        PedRagdoll.Invoke(DirectCast(PedAccess.Invoke(Me, PedAccess.Character), Ped), 1000, 1000, Global.Game.Animation.TRagdollType.Unchanged, True, True, False, PedRagdoll.ApplySlot)
                    End If
                    ' Reached only through the Tertiary-check path with _isReady still pending.
                    ' Every other case in this branch resets the owner's status flags.
                    If Not IsGrabActive AndAlso ActionCheck.Invoke(PedAccess.Invoke(Me, PedAccess.Character), ActionCheck.IsActive) AndAlso _isReady Then
                        If Not recentlyAnimated Then
                            AnimationControl.Invoke(DirectCast(PedAccess.Invoke(Me, PedAccess.Character), Ped), False, AnimationControl.Clear)
                            AnimationPlayer2.Invoke(BoneLookup.Invoke(DirectCast(PedAccess.Invoke(Me, PedAccess.Character), Ped), BoneLookup.Index), AnimationPlayer2.PlaySlot)
                        End If
                    Else
                        StatusFlags.Invoke(_owner, StatusFlags.Reset)
                    End If
                ElseIf AnimSelector.Invoke(Me, AnimSelector.Selected) = TGrabAnim.oneHand Then
                    EntityLinker.Invoke(PedAccess.Invoke(Me, PedAccess.Character), ModelLookup.Invoke(Me, ModelLookup.Target), 0, BoneIndex.Invoke(ModelLookup.Invoke(Me, ModelLookup.Target), Bone.IK_R_Hand, BoneIndex.Lookup), VectorOps.Invoke(New Vector3(-0.292F, -0.108F, -0.508F), DirectCast(_owner, GrabController).CoverPoint, VectorOps.Add), VectorOps.Invoke(New Vector3(-9.3F, 5.249F, 100), DirectCast(_owner, GrabController).EscapePoint, VectorOps.Add), False, False, False, True, True, False, EntityLinker.AttachEntity)
                ElseIf AnimSelector.Invoke(Me, AnimSelector.Selected) = TGrabAnim.twoHands Then
                    EntityLinker.Invoke(PedAccess.Invoke(Me, PedAccess.Character), ModelLookup.Invoke(Me, ModelLookup.Target), 0, BoneIndex.Invoke(ModelLookup.Invoke(Me, ModelLookup.Target), Bone.IK_R_Hand, BoneIndex.Lookup), VectorOps.Invoke(New Vector3(-0.116F, -0.546F, -0.111F), DirectCast(_owner, GrabController).CoverPoint, VectorOps.Add), VectorOps.Invoke(New Vector3(71, 92, 184), DirectCast(_owner, GrabController).EscapePoint, VectorOps.Add), False, False, False, True, True, False, EntityLinker.AttachEntity)
                ElseIf AnimSelector.Invoke(Me, AnimSelector.Selected) = TGrabAnim.oneHandOnRightSide Then
                    ' The probe below the target decides which pair of targets the eased offsets
                    ' approach.
                    If RayCaster.Invoke(ModelLookup.Invoke(Me, ModelLookup.Target), 1.0, IntersectOptions.Everything, 0.5, False, RayCaster.ProbeBelowOp) Then
                        _handOffsetEnd = New Vector3(0.32F, -0.48F, -0.19F)
                        _handTarget = New Vector3(195, 120, 0)
                    Else
                        _handOffsetEnd = New Vector3(0.01499F, -0.493F, 0.138F)
                        _handTarget = New Vector3(238, 166, 0)
                    End If
                    ' Each call closes 1% of the remaining gap. For example, _anchorOffset.X
                    ' moving from 195 toward 238 becomes 195.43. The gap shrinks by a factor of
                    ' 0.99 per call, so it halves after about 69 calls.
                    _anchorPoint = VectorOps.Invoke(_anchorPoint, FloatMath.Invoke(VectorOps.Invoke(_handOffsetEnd, _anchorPoint, VectorOps.Subtract), 0.01F, FloatMath.Multiply), VectorOps.Add)
                    _anchorOffset = VectorOps.Invoke(_anchorOffset, FloatMath.Invoke(VectorOps.Invoke(_handTarget, _anchorOffset, VectorOps.Subtract), 0.01F, FloatMath.Multiply), VectorOps.Add)
                    EntityLinker.Invoke(PedAccess.Invoke(Me, PedAccess.Character), ModelLookup.Invoke(Me, ModelLookup.Target), 0, BoneIndex.Invoke(ModelLookup.Invoke(Me, ModelLookup.Target), Bone.IK_R_Hand, BoneIndex.Lookup), VectorOps.Invoke(_anchorPoint, DirectCast(_owner, GrabController).CoverPoint, VectorOps.Add), VectorOps.Invoke(_anchorOffset, DirectCast(_owner, GrabController).EscapePoint, VectorOps.Add), False, False, False, True, True, False, EntityLinker.AttachEntity)
                End If
            End Sub
#End Region

        End Class
    End Class
End Namespace
