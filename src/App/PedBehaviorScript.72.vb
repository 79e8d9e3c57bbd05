' Two pedestrian behavior states nested in PedContext, both built on StateBase and driven by its
' shared Level counter, where 0 means idle and values above 1 mean running. CoverTask can report
' itself overdue once its level is high and a cooldown has passed, and its Halt drops Level back
' to 0 and notifies the owning context. ApproachPedTask takes the context's Target in
' AcquireTarget, moves from level 0 to 1, picks a Destination near the target and stamps its start
' and check times. Restart then marks it fleeing while it is at an early level.
Imports GTA
Imports GTA.Math

Namespace App

    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Friend Class CoverTask
                Inherits PedContext.StateBase

                ''' <summary>
                ''' Overdue needs both Level above 12 and time since _cooldownStart, as totalled by
                ''' TimeSpanMath, greater than Priority. For example, Level 13 with a total of 6
                ''' against a Priority of 5 gives True, while Level 12 gives False whatever the
                ''' elapsed time.
                ''' </summary>
                Public Overrides Function IsOverdue() As Boolean
                    Dim shouldStart As Boolean
                    If Level > 12 Then
                        Dim now As Date = Clock.GetNow(Clock.NowCall)
                        Dim elapsed As TimeSpan = TimeMath.Subtract(now, _cooldownStart, TimeMath.SubtractCall)
                        shouldStart = TimeSpanMath.GetTotal(elapsed, TimeSpanMath.TotalCall) > Priority
                    Else
                        shouldStart = False
                    End If
                    Return shouldStart
                End Function

                Public Overrides Function IsRunning() As Boolean
                    ' Level 1 counts as started but not running; only level 2 and above report
                    ' running.
                    Return Level > 1
                End Function

                ''' <summary>
                ''' Asks AnimationPlayer to stop five dictionary and clip pairs on the owner ped,
                ''' each looked up through HashLookup and each passed the same 1.5 value.
                ''' </summary>
                Friend Sub ShowEmote()
                    AnimationPlayer.Stop(CType(_ownerPed, Ped), HashLookup.GetText(14876, HashLookup.TextTable), HashLookup.GetText(96638, HashLookup.TextTable), 1.5, AnimationPlayer.StopOp)
                    AnimationPlayer.Stop(CType(_ownerPed, Ped), HashLookup.GetText(13334, HashLookup.TextTable), HashLookup.GetText(97244, HashLookup.TextTable), 1.5, AnimationPlayer.StopOp)
                    AnimationPlayer.Stop(CType(_ownerPed, Ped), HashLookup.GetText(14464, HashLookup.TextTable), HashLookup.GetText(52344, HashLookup.TextTable), 1.5, AnimationPlayer.StopOp)
                    AnimationPlayer.Stop(CType(_ownerPed, Ped), HashLookup.GetText(13916, HashLookup.TextTable), HashLookup.GetText(97372, HashLookup.TextTable), 1.5, AnimationPlayer.StopOp)
                    AnimationPlayer.Stop(CType(_ownerPed, Ped), HashLookup.GetText(14284, HashLookup.TextTable), HashLookup.GetText(53536, HashLookup.TextTable), 1.5, AnimationPlayer.StopOp)
                End Sub

                Public Overrides Sub Halt(ByVal FollowMode As Boolean)
                    Holder30.Invoke(Me, FollowMode, Holder30.Holder30Slot02)

                    ' The base Holder30 call above always runs, but the reset and the
                    ' notifications below only fire when the task was active, so halting an idle
                    ' task does not notify the context again.
                    If Level > 0 Then
                        Level = 0
                        Holder12.Invoke(Context, Holder12.Holder12Slot07)

                        ' The extra context call is made only while the context's IsActive2 flag
                        ' is off.
                        If Not CType(Context, PedContext).IsActive2 Then
                            Holder27.Invoke(Context, Holder27.Holder27Slot01)
                        End If

                        Holder27.Invoke(Me, Holder27.Holder27Slot07)
                    End If
                End Sub

            End Class

            Partial Friend Class ApproachPedTask
                Inherits PedContext.StateBase

                ''' <summary>
                ''' _startedAt and _lastCheck both receive the same clock reading at the end of a
                ''' successful AcquireTarget.
                ''' </summary>
                Private _startedAt As Date
                Private _lastCheck As Date
                Private _target As Object
                Public IsActive As Boolean = False
                Private _isFleeing As Boolean = False
                Public Destination2 As Vector3 = New Vector3()
                Private _lastPosition As Vector3 = New Vector3()
                Private _velocity As Vector3 = New Vector3()
                Private _offset As Vector3 = New Vector3()
                Private _distanceThreshold As Double = 0
                Private _canDetonate As Boolean = False
                Private _isAiming As Boolean = False
                Private _isEngaged As Boolean = True
                Public Speed As Double = 0
                Public Radius As Double = 1
                Public Height As Double = 1
                Private _elapsed As Double = 0

                Public Sub New(ByVal p_parentObj As PedContext, Optional ByVal p_subMode As Integer = -1)
                    MyBase.New(p_parentObj, p_subMode)
                End Sub

                Public Overrides Function IsOverdue() As Boolean
                    Return Level = 0
                End Function

                Public Overrides Function IsRunning() As Boolean
                    Return Level > 1
                End Function

                Public Overrides Sub AcquireTarget(ByRef entity As Entity, Optional ByVal position As Vector3 = Nothing, Optional ByVal resetState As Boolean = True)
                    _target = CType(Context, PedContext).Target
                    IsArmed = False
                    StateCalls.Begin(Me, entity, position, resetState, StateCalls.BeginCall)

                    ' If either target check rejects the target, the task hands off through
                    ' Holder30 with True and returns before storing the entity or touching Level.
                    If PedQuery.Check(_target, PedQuery.CheckCall) OrElse Not ActionCheck.Check(_target, ActionCheck.CheckCall) Then
                        Holder30.Invoke(Me, True, Holder30.Holder30Slot03)
                        Return
                    End If

                    HeldEntity = entity

                    ' Only an idle task goes on to plan a destination; an active one just keeps
                    ' the newly held entity.
                    If Level <> 0 Then
                        Return
                    End If

                    Dim groundPosition As Vector3 = VectorMath.Transform(EntityPosition.GetPosition(_target, EntityPosition.PositionCall), VectorMath.TransformCall)

                    Dim inSight As Boolean = Not EntityChecks.Check(entity, EntityChecks.CheckCall) AndAlso (CType(Context, PedContext).IsActive2 OrElse RayCaster.Cast(CType(_target, Entity), 2.0, IntersectOptions.Everything, 0.5, False, RayCaster.CastCall))

                    ' When the target is in sight and the transformed ground point is more than 10
                    ' units above or below it, the task stays at level 0.
                    If inSight AndAlso MathUtil3.Abs(groundPosition.Z - EntityPosition.GetPosition(_target, EntityPosition.PositionCall).Z, MathUtil3.AbsCall) > 10.0F Then
                        Return
                    End If

                    Level = 1
                    ' The default destination is the target position combined with the context's
                    ' Destination scaled by 5.
                    Destination = VectorOps.Combine(EntityPosition.GetPosition(_target, EntityPosition.PositionCall), FloatMath.Scale(CType(Context, PedContext).Destination, 5.0F, FloatMath.ScaleCall), VectorOps.CombineCall)

                    ' A vertical gap of exactly 10 fails this test, so the destination stays based
                    ' on the target.
                    Dim sameLevel As Boolean = Not EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.CheckCall) AndAlso MathUtil3.Abs(groundPosition.Z - EntityPosition.GetPosition(_target, EntityPosition.PositionCall).Z, MathUtil3.AbsCall) < 10.0F

                    If sameLevel Then
                        Destination = VectorOps.Combine(groundPosition, FloatMath.Scale(CType(Context, PedContext).Destination, 5.0F, FloatMath.ScaleCall), VectorOps.CombineCall)
                        ' The destination is lifted half a unit above the ground point, so a
                        ' ground Z of 20.0 gives 20.5.
                        Destination.Z = CSng(groundPosition.Z + 0.5)
                    End If

                    _lastPosition = New Vector3()
                    _offset = New Vector3()
                    PedTaskCalls.Run(CType(_target, Ped), 2.0, PedTaskCalls.RunCall)
                    _distanceThreshold = 0
                    _isEngaged = True
                    _startedAt = Clock.GetNow(Clock.NowCall)
                    _lastCheck = Clock.GetNow(Clock.NowCall)
                End Sub

                Public Overrides Sub Restart(ByVal source As Entity, Optional ByVal position As Vector3 = Nothing)
                    ' Only levels 1 to 3 switch to fleeing; level 0 and level 4 or higher leave
                    ' all state unchanged.
                    Dim shouldFlee As Boolean = Level > 0 AndAlso Level < 4

                    If shouldFlee Then
                        _isFleeing = True
                        ActionIds.Clear()
                        Destination2 = New Vector3()
                    End If
                End Sub

                ''' <summary>
                ''' This is true from level 1, one level earlier than IsRunning, which needs level
                ''' 2.
                ''' </summary>
                Public Function IsReady2() As Boolean
                    Return Level > 0
                End Function

            End Class

        End Class

    End Class

End Namespace
