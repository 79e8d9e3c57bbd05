' Holds two states of PedBehaviorScript's PedContext, each keyed on the integer Level that
' StateBase exposes. ActivePedState resets its own fields and the context when halted, and offers
' shared lookups on one slot held across all instances. IdleBehavior runs a staged sequence:
' Restart moves it from Level 0 to 1, and each UpdateTarget call then advances it one stage at a
' time up to Level 8. Each stage change resets _timerStart, which the stage waits and the 2000 cap
' measure against. The launch stage also stamps _startTime, which IsOverdue measures against.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Friend Class ActivePedState
                Inherits StateBase

                ''' <summary>
                ''' One slot shared by every ActivePedState instance. IsTaskCleared and
                ''' GetCurrentTask both read it, so they always agree on whether a task is present.
                ''' </summary>
                Private Shared _activeBehaviour As Object

                ''' <summary>
                ''' Holder30.lta is called on every Halt. The reset that follows runs only while
                ''' Level is above 0, so halting an already idle state changes none of the fields
                ''' below.
                ''' </summary>
                Public Overrides Sub Halt(value As Boolean)
                    Holder30.lta(Me, value, Holder30.Holder30Slot02)

                    ' The reset sets Level to 0, which makes this block not run again until
                    ' something raises Level.
                    If Level > 0 Then
                        Level = 0
                        MinRange = 0.0
                        MaxRange = 1.0
                        BlendWeight = 1.0
                        _isAiming = False

                        Holder12.lqh(Context, Holder12.Holder12Slot07)
                        Holder27.lsf(Context, Holder27.Holder27Slot01)

                        AnimationPlayer.izt(DirectCast(_target, Ped), HashLookup.iaj(13128, HashLookup.iag), HashLookup.iaj(97430, HashLookup.iag), 1.5, AnimationPlayer.izs)
                        AnimationPlayer.izt(DirectCast(_target, Ped), HashLookup.iaj(13486, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 1.5, AnimationPlayer.izs)

                        ' ClimbRate on the context is refreshed from the target's current position
                        ' as the last step of the reset, after both animation calls.
                        Dim targetPosition As Vector3 = EntityPosition.iib(_target, EntityPosition.ihv)
                        DirectCast(Context, PedContext).ClimbRate = VectorDistance2.jqe(targetPosition, VectorDistance2.jqd)
                    End If
                End Sub

                Friend Shared Function IsTaskCleared() As Boolean
                    ' True only while the shared slot holds Nothing.
                    Return _activeBehaviour Is Nothing
                End Function

                Friend Shared Function GetCurrentTask() As ActivePedState
                    ' If the slot is empty, DirectCast returns Nothing. If it holds an object that
                    ' is not an ActivePedState, DirectCast throws InvalidCastException.
                    Return DirectCast(_activeBehaviour, ActivePedState)
                End Function

                Friend Shared Sub ClearIntList(list As Object)
                    ' The argument must be a List(Of Integer). Any other type makes DirectCast
                    ' throw, and Nothing causes a NullReferenceException on Clear.
                    DirectCast(list, List(Of Integer)).Clear()
                End Sub

            End Class

            Partial Friend Class IdleBehavior
                Inherits StateBase

                ''' <summary>
                ''' Stage timer, restamped on every Level change. It measures each stage's own wait,
                ''' the 2000 cap and the 400 timeout at Level 8.
                ''' </summary>
                Private _timerStart As DateTime
                ''' <summary>
                ''' Refreshed from the context's Target at the start of every UpdateTarget, so each
                ''' tick works on the current target.
                ''' </summary>
                Private _pedHandle As Object
                ''' <summary>
                ''' Stamped only when Level 6 launches. IsOverdue measures from this time rather
                ''' than from the stage timer.
                ''' </summary>
                Private _startTime As DateTime
                Friend Shared CurrentInstance As Object

                ''' <summary>
                ''' Apart from the base constructor, it only makes two Diagnostics2.iad calls. Level
                ''' stays wherever StateBase leaves it.
                ''' </summary>
                Public Sub New(owner As PedContext, Optional id As Integer = -1)
                    MyBase.New(owner, id)
                    Diagnostics2.iad(Diagnostics2.hzj)
                    Diagnostics2.iad(Diagnostics2.hzk)
                End Sub

                Public Overrides Sub Restart(target As Entity, Optional offsetValue As Vector3 = Nothing)
                    Dim canStart As Boolean

                    ' Restart is ignored while a sequence is under way. A start needs Level 0 and
                    ' a passing EntityChecks.iio check on the target.
                    If Level = 0 Then
                        canStart = EntityChecks.iio(target, EntityChecks.iie)
                    Else
                        canStart = False
                    End If

                    ' Starting sets Level 1, clears the flee and interrupt flags, holds the
                    ' target, and zeroes Offset. It also marks the context as started and stamps
                    ' the stage timer.
                    If canStart Then
                        Level = 1
                        IsFleeing = False
                        IsInterrupted = False
                        HeldEntity = target
                        Offset = New Vector3()
                        DirectCast(Context, PedContext).IsStarted = True
                        _timerStart = Clock.iat(Clock.ias)
                    End If
                End Sub

                ''' <summary>
                ''' True from Level 1 on, whereas IsRunning needs Level 2. A state still at Level 1
                ''' is therefore moving but not yet running.
                ''' </summary>
                Public Function IsMoving() As Boolean
                    Return Level > 0
                End Function

                Public Overrides Function IsOverdue() As Boolean
                    Dim result As Boolean

                    ' In the stage sequence shown, only Level 8 passes this test. For example,
                    ' with a Priority of 500, the state is overdue once more than 500 units have
                    ' elapsed since launch.
                    If Level > 7 Then
                        Dim currentTime As DateTime = Clock.iat(Clock.ias)
                        Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _startTime, TimeMath.iau)
                        result = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > Priority
                    Else
                        result = False
                    End If

                    Return result
                End Function

                Public Overrides Function IsRunning() As Boolean
                    Return Level > 1
                End Function

                ''' <summary>
                ''' Called once per tick. It first checks that the target is still usable, then does
                ''' per-tick work shared by several stages, then runs the current stage's step.
                ''' </summary>
                Public Overrides Sub UpdateTarget()
                    Holder12.lqh(Me, Holder12.Holder12Slot18)

                    Dim ctx As PedContext = DirectCast(Context, PedContext)
                    _pedHandle = ctx.Target

                    Dim isLost As Boolean
                    ' The target counts as lost if PedQuery.jpn is true, or if ActionCheck.jev is
                    ' false. A lost target ends the state through Holder30.lta, even at Level 0.
                    If Not PedQuery.jpn(_pedHandle, PedQuery.jou) Then
                        isLost = Not ActionCheck.jev(_pedHandle, ActionCheck.jee)
                    Else
                        isLost = True
                    End If

                    If isLost Then
                        Holder30.lta(Me, True, Holder30.Holder30Slot05)
                        Return
                    End If

                    If Not (Level > 0) Then
                        Return
                    End If

                    ' Level 1 is exempt from this cap because it has not yet stamped a stage
                    ' timer. From Level 2 on, a stage that has not advanced within 2000 units ends
                    ' the state.
                    If Level > 1 Then
                        Dim currentTime As DateTime = Clock.iat(Clock.ias)
                        Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _timerStart, TimeMath.iau)

                        If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 2000.0 Then
                            Holder30.lta(Me, True, Holder30.Holder30Slot05)
                            Return
                        End If

                        ' At Levels 2 through 6, the target is moved each tick to a point derived
                        ' from Holder24.lrf and its current position, with the height taken down
                        ' by 20.
                        If Level < 7 Then
                            Dim dropPoint As Vector3 = NativeLerp.jxm(VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), EntityPosition.iib(_pedHandle, EntityPosition.iht), VectorOps.isk), VectorMath.iyo), 0.0, NativeLerp.jxl)

                            If Level < 7 Then
                                dropPoint.Z -= 20.0F
                            Else
                                dropPoint.Z += 75.0F
                            End If

                            AttachUtil.kjw(DirectCast(_pedHandle, Entity), dropPoint, 2, True, AttachUtil.kjv)
                        End If

                        ' Both context flags are set on every tick from Level 2 on. EndTime is
                        ' then restamped on every tick from Level 5 on.
                        ctx.IsBlended = True
                        ctx.IsCalm = True

                        If Level > 4 Then
                            ctx.EndTime = Clock.iat(Clock.ias)
                        End If

                        ' At Levels 2 through 4, EntityActions.izr gets a vector combining three
                        ' terms: the direction from the target to Holder24.lrf scaled by 10, a
                        ' tenth of the held entity's position, and 1.5 times a VectorFactory
                        ' vector. The sum is scaled by a Holder26.lrk value. ForceApplier2.knz
                        ' then gets the target's VectorDistance2.jqe value times 1.1.
                        If Level < 5 Then
                            EntityActions.izr(_pedHandle, FloatMath.isf(VectorOps.isl(VectorOps.isl(FloatMath.isf(VectorMath.iyt(VectorOps.isl(EntityPosition.iib(_pedHandle, EntityPosition.iht), Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), VectorOps.isk), VectorMath.iyo), 10.0F, FloatMath.ise), FloatMath.isf(EntityPosition.iib(HeldEntity, EntityPosition.ihv), 0.1F, FloatMath.ise), VectorOps.isj), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 1.5F, FloatMath.ise), VectorOps.isj), CSng(Holder26.lrk(Context, Holder26.Holder26Slot02)), FloatMath.ise), EntityActions.izf)

                            Dim pedPosition As Vector3 = EntityPosition.iib(_pedHandle, EntityPosition.ihv)
                            ForceApplier2.knz(Context, VectorDistance2.jqe(pedPosition, VectorDistance2.jqd) * 1.1, False, ForceApplier2.kny)
                        End If
                    End If

                    Select Case Level
                        Case 1
                            ' The first test passes NativeVisibility.krj 55 as an argument. If it
                            ' fails, a Holder19.lqv attempt that passes 80 as an argument decides
                            ' whether to keep waiting or end the state.
                            If Not NativeVisibility.krj(Context, DirectCast(HeldEntity, Entity), 55.0, NativeVisibility.kri) Then
                                If Not Holder19.lqv(Context, Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), DirectCast(HeldEntity, Entity), 80, 1.0, True, Holder19.Holder19Slot01) Then
                                    Holder30.lta(Me, True, Holder30.Holder30Slot05)
                                End If
                            Else
                                Level = 2
                                Holder12.lqh(Context, Holder12.Holder12Slot07)
                                FrameDelay.jkl(Context, 20.0, FrameDelay.jjr)
                                _timerStart = Clock.iat(Clock.ias)
                            End If

                        Case 2
                            ' Until EntityCheck.iyd is true, PedAnimator.iyf is reissued every
                            ' tick with twice the context's BlendSpeed. Once the check is true,
                            ' the stage advances and EntityAnimator.iyn is called with the full
                            ' BlendTarget.
                            If Not EntityCheck.iyd(DirectCast(_pedHandle, Entity), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 1.0, EntityCheck.iyb) Then
                                PedAnimator.iyf(DirectCast(_pedHandle, Ped), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 2.0 * ctx.BlendSpeed, Global.Game.Animation.animFlags.unk2_air, False, 1.0, 0.134725568294525, True, "", -8.0, -1, False, PedAnimator.iye)
                            Else
                                Level = 3
                                EntityAnimator.iyn(DirectCast(_pedHandle, Entity), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 1.0 * ctx.BlendTarget, EntityAnimator.iyk)
                                _timerStart = Clock.iat(Clock.ias)
                            End If

                        Case 3
                            ' The stage advances once the same check with 0.264725568294525 turns
                            ' false. EntityAnimator.iyn is then called with 0.01 times
                            ' BlendTarget.
                            If Not EntityCheck.iyd(DirectCast(_pedHandle, Entity), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 0.264725568294525, EntityCheck.iyb) Then
                                Level = 4
                                EntityAnimator.iyn(DirectCast(_pedHandle, Entity), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 0.01 * ctx.BlendTarget, EntityAnimator.iyk)
                                _timerStart = Clock.iat(Clock.ias)
                            End If

                        Case 4
                            ' A fixed wait with no condition: about 300 units after Level 4 began,
                            ' the AudioUtil.jhp call fires and Level 5 starts. This is well inside
                            ' the 2000 cap.
                            Dim waitTime As Short = 300
                            Dim currentTime As DateTime = Clock.iat(Clock.ias)
                            Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _timerStart, TimeMath.iau)

                            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > waitTime Then
                                Level = 5
                                AudioUtil.jhp(Context, DirectCast(HeldEntity, Entity), 20, False, 1.0, AudioUtil.jhn)
                                _timerStart = Clock.iat(Clock.ias)
                            End If

                        Case 5
                            ' At Levels 5 and 6, the target is pushed each tick along the
                            ' direction from itself to Holder24.lrf, scaled by 20 and by the
                            ' Holder26.lrk value, with the same ForceApplier2.knz call as in the
                            ' earlier stages.
                            EntityActions.izr(_pedHandle, FloatMath.isf(FloatMath.isf(VectorOps.isl(Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), EntityPosition.iib(_pedHandle, EntityPosition.iht), VectorOps.isk), 20.0F, FloatMath.ise), CSng(Holder26.lrk(Context, Holder26.Holder26Slot02)), FloatMath.ise), EntityActions.izf)

                            Dim pedPosition As Vector3 = EntityPosition.iib(_pedHandle, EntityPosition.ihv)
                            ForceApplier2.knz(Context, VectorDistance2.jqe(pedPosition, VectorDistance2.jqd) * 1.1, False, ForceApplier2.kny)

                            ' The stage advances when NativeVisibility.krj passes with 4 as an
                            ' argument. EntityAnimator.iyn is then called with 1.75 times
                            ' BlendTarget.
                            If NativeVisibility.krj(Context, DirectCast(HeldEntity, Entity), 4.0, NativeVisibility.kri) Then
                                Level = 6
                                EntityAnimator.iyn(DirectCast(_pedHandle, Entity), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 1.75 * ctx.BlendTarget, EntityAnimator.iyk)
                                _timerStart = Clock.iat(Clock.ias)
                            End If

                        Case 6
                            EntityActions.izr(_pedHandle, FloatMath.isf(FloatMath.isf(VectorOps.isl(Holder24.lrf(Me, True, 1.0, Holder24.Holder24Slot01), EntityPosition.iib(_pedHandle, EntityPosition.iht), VectorOps.isk), 20.0F, FloatMath.ise), CSng(Holder26.lrk(Context, Holder26.Holder26Slot02)), FloatMath.ise), EntityActions.izf)

                            Dim pedPosition As Vector3 = EntityPosition.iib(_pedHandle, EntityPosition.ihv)
                            ForceApplier2.knz(Context, VectorDistance2.jqe(pedPosition, VectorDistance2.jqd) * 1.1, False, ForceApplier2.kny)

                            Dim released As Boolean = False
                            ' The launch can come from either of two tests. One is
                            ' NativeVisibility.krj with 2 as an argument. The other is the
                            ' EntityCheck.iyd test with 0.344725568294525 turning false.
                            If Not EntityCheck.iyd(DirectCast(_pedHandle, Entity), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 0.344725568294525, EntityCheck.iyb) Then
                                EntityAnimator.iyn(DirectCast(_pedHandle, Entity), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 0.1, EntityAnimator.iyk)
                                released = True
                            End If

                            Dim launch As Boolean
                            If NativeVisibility.krj(Context, DirectCast(HeldEntity, Entity), 2.0, NativeVisibility.kri) Then
                                launch = True
                            Else
                                launch = released
                            End If

                            If launch Then
                                Level = 7
                                ' Offset is the BoneOps.isi result for the held entity and the
                                ' target's position, scaled by 1.15.
                                Offset = FloatMath.isf(BoneOps.isi(HeldEntity, EntityPosition.iib(_pedHandle, EntityPosition.iht), BoneOps.ish), 1.15F, FloatMath.ise)
                                EntityAnimator.iyn(DirectCast(_pedHandle, Entity), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 1.5 * ctx.BlendTarget, EntityAnimator.iyk)

                                Dim launchTarget As Vector3 = VectorMath.iyt(VectorOps.isl(Holder24.lrf(Me, False, 1.0, Holder24.Holder24Slot01), EntityPosition.iib(_pedHandle, EntityPosition.iht), VectorOps.isk), VectorMath.iyo)
                                ' The launch point is the direction from the target to
                                ' Holder24.lrf, lifted by 0.1 on Z.
                                launchTarget.Z = CSng(launchTarget.Z + 0.1)

                                Dim speedFactor As Double = 1.0
                                Dim textureIndex As Integer = DirectCast(ctx.Config, PedSettings).TextureIndex

                                FollowTasks.jhy(Context, DirectCast(HeldEntity, Entity), Not IsLocked, FollowTasks.jhx)
                                HotkeyBinder.ifi(Me, 200, HotkeyBinder.iff)
                                ' With speedFactor at 1.0, the value passed to Holder31.ltc is 12
                                ' × 1 × 5 = 60. The texture index comes from the context's
                                ' PedSettings.
                                Holder31.ltc(Context, DirectCast(HeldEntity, Entity), launchTarget, 12.0 * speedFactor * 5.0, textureIndex, 1.0, 0.0, 1.0, Holder31.Holder31Slot01)
                                AreaPush.lap(2, 0.1 * DirectCast(ctx.Config, PedSettings).JumpHeight, EntityPosition.iib(_pedHandle, EntityPosition.iht), 20.0, AreaPush.lao)
                                NativeCover.ivn(Context, DirectCast(HeldEntity, Entity), NativeCover.ivm)

                                ' Both timers are stamped at the launch. IsOverdue measures from
                                ' _startTime, and Level 7 measures its stage cap from _timerStart.
                                _startTime = Clock.iat(Clock.ias)
                                _timerStart = Clock.iat(Clock.ias)
                            End If

                        Case 7
                            ' The stage advances once the EntityCheck.iyd test with
                            ' 0.434725568294525 turns false. EntityAnimator.iyn is then called
                            ' with 0.1 times BlendTarget.
                            If Not EntityCheck.iyd(DirectCast(_pedHandle, Entity), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 0.434725568294525, EntityCheck.iyb) Then
                                Level = 8
                                Dim blend As Double = 1.0
                                EntityAnimator.iyn(DirectCast(_pedHandle, Entity), HashLookup.iaj(13334, HashLookup.iag), HashLookup.iaj(97244, HashLookup.iag), 0.1 * ctx.BlendTarget * blend, EntityAnimator.iyk)
                                _timerStart = Clock.iat(Clock.ias)
                            End If

                        Case 8
                            Dim timeout As Short = 400

                            Dim grounded As Boolean
                            ' The target is repositioned only when the context is grounded and
                            ' IsActive2 is off. It is sent to 0.95 times its own position.
                            If ctx.IsActive2 Then
                                grounded = False
                            Else
                                grounded = ctx.IsGrounded
                            End If

                            If grounded Then
                                Dim targetPed As Ped = DirectCast(_pedHandle, Ped)
                                EntityActions.izr(_pedHandle, FloatMath.isf(EntityPosition.iib(targetPed, EntityPosition.ihv), 0.95F, FloatMath.ise), EntityActions.izf)
                            End If

                            Dim currentTime As DateTime = Clock.iat(Clock.ias)
                            Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _timerStart, TimeMath.iau)

                            ' About 400 units after Level 8 began, the state ends through
                            ' Holder30.lta with False, unlike the True passed on the failure paths
                            ' above.
                            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > timeout Then
                                Holder30.lta(Me, False, Holder30.Holder30Slot05)
                            End If
                    End Select
                End Sub

            End Class

        End Class

    End Class
End Namespace
