' Holds the per-ped state logic of a script: a base state that tracks a held entity, a stage
' number (Level), a list of timed step records and a computed destination, plus a chase behavior
' built on it. The chase behavior moves through stages by setting Level: AcquireTarget sets 1,
' ResetState sets 30 and Initialize sets 50. IsRunning, IsOverdue and IsWaitingForTargets read
' that number. ComputeDestination reads the shared HeldEntity and Offset fields that AcquireTarget
' and Initialize fill in. Each HitRecord in Steps times itself from Start and raises an exception
' once its timeout has passed.
Imports GTA
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class PedContext
        Partial Public Class StateBase

            ''' <summary>
            ''' Turns every step record off but keeps the records in Steps, so waypoints added
            ''' earlier survive a restart. The base body ignores target and position.
            ''' </summary>
            Public Overridable Sub Restart(target As Entity, Optional position As Vector3 = Nothing)
                IsReady = False

                For Each item As HitRecord In Steps
                    item.IsActive = False
                Next

                IsFleeing = False
                IsInterrupted = False
            End Sub

            ''' <summary>
            ''' Staged means Level above zero; IsStaged in ChaseBehavior applies the same test.
            ''' </summary>
            Public Function HasStage() As Boolean
                Return Level > 0
            End Function

            ''' <summary>
            ''' Acts only while HeldEntity exists; otherwise it returns the Destination stored by
            ''' the last call unchanged. Prediction is used when Offset is the zero vector or the
            ''' held entity is a ped; otherwise the offset is turned into a world point on the
            ''' entity.
            ''' </summary>
            Public Function ComputeDestination(adjust As Boolean, Optional scale As Double = 1.0) As Vector3
                If EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.ExistsOp) Then
                    Dim useProjection As Boolean

                    If Not VectorCompare.AreEqual(Offset, Nothing, VectorCompare.EqualsOp) Then
                        useProjection = EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.IsPedOp)
                    Else
                        useProjection = True
                    End If

                    If useProjection Then
                        Destination = MotionPredictor.Predict(CType(HeldEntity, Entity), False, MotionPredictor.PredictOp)

                        If adjust Then
                            ' The normalized difference between the target position and the
                            ' prediction, times scale, has its Z cleared after normalizing, so the
                            ' horizontal shift can be shorter than scale: a difference of (3,0,4)
                            ' normalizes to (0.6,0,0.8), and with scale 1 the shift is (0.6,0,0).
                            Dim shift As Vector3 = FloatMath.Scale(VectorMath.Apply(VectorOps.Combine(EntityPosition.Read(CType(Context, PedContext).Target, EntityPosition.PositionOp), Destination, VectorOps.SubtractOp), VectorMath.NormalizeOp), CSng(scale), FloatMath.ScaleOp)
                            shift.Z = 0
                            Destination = VectorOps.Combine(Destination, shift, VectorOps.AddOp)
                        End If
                    ElseIf adjust Then
                        Dim useWideOffset As Boolean

                        If EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.ExistsOp) Then
                            useWideOffset = EntityChecks.Check(CType(HeldEntity, Entity), EntityChecks.IsVehicleOp)
                        Else
                            useWideOffset = False
                        End If

                        ' Vehicles get their offset stretched by 1.2, so an Offset of (1,2,0) is
                        ' placed at (1.2,2.4,0) in the vehicle's frame.
                        If useWideOffset Then
                            Destination = BoneOps.ToWorld(HeldEntity, FloatMath.Scale(Offset, 1.2F, FloatMath.ScaleOp), BoneOps.ToWorldOp)
                        Else
                            Destination = BoneOps.ToWorld(HeldEntity, Offset, BoneOps.ToWorldOp)
                        End If
                    Else
                        ' Without adjust and with a non-ped offset, the entity's own origin is
                        ' used and Offset is ignored.
                        Destination = BoneOps.ToWorld(HeldEntity, Nothing, BoneOps.ToWorldOp)
                    End If
                End If

                Return Destination
            End Function

            ''' <summary>
            ''' A positive Duration wins; at zero or below, for example after Halt has cleared it,
            ''' the context's _damageScale is returned instead.
            ''' </summary>
            Public Function GetElapsedTime() As Double
                If Duration > 0 Then
                    Return Duration
                Else
                    Return CType(Context, PedContext)._damageScale
                End If
            End Function

            ''' <summary>
            ''' Base states are never overdue; ChaseBehavior overrides this with a time check.
            ''' </summary>
            Public Overridable Function IsOverdue() As Boolean
                Return False
            End Function

            Public Overridable Function IsRunning() As Boolean
                Return False
            End Function

            ''' <summary>
            ''' The timeout passed here becomes the record's limit; the record starts active but not
            ''' started, so its clock runs only after Start.
            ''' </summary>
            Public Sub AddWaypoint(anchor As Entity, position As Vector3, timeoutSeconds As Integer, stepDuration As Double)
                Dim record As New HitRecord(timeoutSeconds)
                record.Anchor = anchor
                record.Position = position

                record.Duration = stepDuration

                Steps.Add(record)
            End Sub

            ''' <summary>
            ''' Does nothing for an unstaged state. Otherwise it clears timing and lock flags, and
            ''' IsReady takes the caller's value.
            ''' </summary>
            Public Overridable Sub Halt(ready As Boolean)
                If Level > 0 Then
                    Duration = 0
                    _isReady = False
                    IsSuspended = False
                    IsReady = ready
                    IsLocked = False

                    Dim blocked As Boolean
                    ' The ray cast is skipped while the context's IsActive2 is set; a hit from the
                    ' target marks the context.
                    If CType(Context, PedContext).IsActive2 Then
                        blocked = False
                    Else
                        blocked = RayCaster.Cast(CType(CType(Context, PedContext).Target, Entity), 4.0, IntersectOptions.Everything, 0.5, False, RayCaster.CastOp)
                    End If

                    If blocked Then
                        EntityMarker.Mark(Context, EntityMarker.MarkOp)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' One timed step. _attempts holds the timeout given to the constructor and is compared
            ''' against elapsed time in CheckTimeout.
            ''' </summary>
            Public Class HitRecord
                Public Position As Vector3
                Public Anchor As Object
                Public Duration As Double
                Private _attempts As Integer
                Private _startedAt As Date
                Public IsActive As Boolean
                Public IsStarted As Boolean
                Public IsFinished As Boolean

                ''' <summary>
                ''' With the default of -1, any elapsed time is greater than the limit, so the first
                ''' CheckTimeout after Start finishes the record and throws.
                ''' </summary>
                Public Sub New(Optional timeoutSeconds As Integer = -1)
                    Diagnostics2.Register(Diagnostics2.RegisterOpA)
                    Diagnostics2.Register(Diagnostics2.RegisterOpB)

                    IsFinished = False

                    IsStarted = False

                    IsActive = True

                    _attempts = timeoutSeconds
                End Sub

                ''' <summary>
                ''' Only the first call records the start time, so calling it again does not extend
                ''' the timeout.
                ''' </summary>
                Public Sub Start()
                    If Not IsStarted Then

                        IsStarted = True

                        _startedAt = Clock.GetTime(Clock.TimeOp)
                    End If
                End Sub

                ''' <summary>
                ''' Does nothing before Start. Once the elapsed total passes the limit, the record
                ''' is marked finished and no longer started, and an exception is thrown that
                ''' callers must handle. With a limit of 5, a check 6 units after Start throws.
                ''' </summary>
                Public Sub CheckTimeout()
                    If IsStarted Then
                    Else
                        Exit Sub
                    End If

                    Dim now As Date = Clock.GetTime(Clock.TimeOp)
                    Dim elapsed As TimeSpan = TimeMath.Subtract(now, _startedAt, TimeMath.SubtractOp)

                    If TimeSpanMath.Total(elapsed, TimeSpanMath.TotalOp) > _attempts Then

                        IsStarted = False

                        IsFinished = True

                        Throw New Exception(HashLookup.GetText(26404, HashLookup.TextOp))
                    End If
                End Sub
            End Class
        End Class

        Partial Friend Class ChaseBehavior
            Inherits StateBase

            ''' <summary>
            ''' Targets whose entity key is in this list are skipped by AcquireTarget.
            ''' </summary>
            Private _collectedIds As List(Of Integer)
            Private _lastUpdate As Date
            Private _targetEntity As Object
            Private _pendingTarget As Object
            Private _entity As Object
            Private _lastPosition As Vector3
            Private _fallStart As Date
            Private _deadline As Date
            Private _pendingTask As Object
            Private _level As Byte
            Private _lastSwitch As Date
            Private _cooldownEnd As Date
            Private _isAlerted As Boolean
            Private _vehicleRef As Object
            Private _isBlocked As Boolean
            Private _retreatPoint As Vector3
            Private _backup As Object
            Private _timeoutAt As Date
            Private _armsRaised As Boolean
            Private _hasStumbled As Boolean
            Private _spawnTime As Date

            Public Sub New(owner As PedContext, index As Integer)
                MyBase.New(owner, index)
                _collectedIds = New List(Of Integer)
            End Sub

            ''' <summary>
            ''' The context's target is cached first because the distance check and PedTasks.Engage
            ''' below read it. After StateDispatch.Enter, the rest runs only if Level is still 0.
            ''' </summary>
            Public Overrides Sub AcquireTarget(ByRef target As Entity, Optional position As Vector3 = Nothing, Optional force As Boolean = True)
                _targetEntity = CType(Context, PedContext).Target

                StateDispatch.Enter(Me, target, position, force, StateDispatch.EnterOp)

                If Level = 0 Then
                    ' A live grab-controller target replaces the passed target, and because target
                    ' is ByRef the caller sees the replacement.
                    If EntityChecks.Check(CType(CType(CType(Context, PedContext).Data, Grabbing.GrabController).Target, Entity), EntityChecks.ExistsOp) Then
                        target = CType(CType(CType(Context, PedContext).Data, Grabbing.GrabController).Target, Entity)
                    End If

                    _armsRaised = Not ActionCheck.Check(CType(Context, PedContext).Data, ActionCheck.CheckOp)

                    If EntityChecks.Check(target, EntityChecks.ExistsOp) Then
                        If EntityChecks.Check(target, EntityChecks.IsPedOp) Then
                            ' Engagement continues only for an existing ped that is not visible to
                            ' CachedModelRef and whose key is not in _collectedIds.
                            If Not Visibility.IsVisible(CachedModelRef, CType(target, Ped), Visibility.VisibleOp) Then
                                If Not _collectedIds.Contains(EntityKeys.GetKey(target, EntityKeys.KeyOp)) Then

                                    AlertSystem.Raise(CType(Context, PedContext).MapKey, True, AlertSystem.RaiseOp)

                                    Dispatcher.Send(CType(Context, PedContext).MapKey, False, Dispatcher.KeyOp)
                                    Dispatcher.Send(Me, True, Dispatcher.SelfOp)

                                    ' Level 1 marks the state staged, but IsRunning stays false
                                    ' until Level goes above 1.
                                    Level = 1
                                    IsFleeing = False
                                    IsInterrupted = False

                                    HeldEntity = target

                                    Dim ownPosition As Vector3 = EntityPosition.Read(_targetEntity, EntityPosition.PositionOp)

                                    ' The sound plays only when the context target is more than
                                    ' 1.5 from the point that Holder24 returns.
                                    If VectorDistance.Measure(ownPosition, Holder24.Run(Me, False, 1.0, Holder24.Holder24Slot01), VectorDistance.MeasureOp) > 1.5 Then
                                        AudioUtil.Play(Context, CType(HeldEntity, Entity), 1, True, 0.75, AudioUtil.PlayOp)
                                    End If

                                    ' Clearing Offset makes ComputeDestination take the prediction
                                    ' path for this target.
                                    Offset = Nothing

                                    ' The two holders are paired into one route waypoint;
                                    ' IsWaitingForTargets later needs both of their held entities
                                    ' to exist.
                                    _pendingTarget = New Global.Game.Animation.EntityHolder(DirectCast(EffectHandle, String), Global.Game.Animation.EntityHolder.TEntType.Props, Nothing, Nothing, False, 50, Nothing, VehicleSeat.Driver)
                                    _entity = New Global.Game.Animation.EntityHolder(HashLookup.GetText(96270, HashLookup.TextOp), Global.Game.Animation.EntityHolder.TEntType.Props, Nothing, Nothing, False, 50, Nothing, VehicleSeat.Driver)

                                    RouteWaypoints.Add(New RouteWaypoint(CType(_pendingTarget, Global.Game.Animation.EntityHolder), CType(_entity, Global.Game.Animation.EntityHolder)))

                                    PedTasks.Engage(CType(HeldEntity, Entity), CType(_targetEntity, Ped), 3.0, 2000, PedTasks.EngageOp)

                                    _lastUpdate = Clock.GetTime(Clock.TimeOp)
                                End If
                            End If
                        End If
                    End If
                End If
            End Sub

            Public Function IsStaged() As Boolean
                Return Level > 0
            End Function

            ''' <summary>
            ''' Only stages above 4, such as 30 from ResetState or 50 from Initialize, can be
            ''' overdue: that happens once the time since _lastSwitch exceeds Priority. Level 1 is
            ''' never overdue.
            ''' </summary>
            Public Overrides Function IsOverdue() As Boolean
                Dim overdue As Boolean

                If Level > 4 Then
                    Dim now As Date = Clock.GetTime(Clock.TimeOp)
                    Dim elapsed As TimeSpan = TimeMath.Subtract(now, _lastSwitch, TimeMath.SubtractOp)
                    overdue = TimeSpanMath.Total(elapsed, TimeSpanMath.TotalOp) > Priority
                Else
                    overdue = False
                End If

                If overdue Then
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Overrides Function IsRunning() As Boolean
                Return Level > 1
            End Function

            ''' <summary>
            ''' True only while both holders exist with live entities and the state is still
            ''' unstaged.
            ''' </summary>
            Public Function IsWaitingForTargets() As Boolean
                If _pendingTarget IsNot Nothing Then
                    If EntityChecks.Check(CType(CType(_pendingTarget, Global.Game.Animation.EntityHolder).HeldEntity, Entity), EntityChecks.ExistsOp) Then
                        If _entity IsNot Nothing Then
                            If EntityChecks.Check(CType(CType(_entity, Global.Game.Animation.EntityHolder).HeldEntity, Entity), EntityChecks.ExistsOp) Then
                                Return Level = 0
                            End If
                        End If
                    End If
                End If

                Return False
            End Function

            ''' <summary>
            ''' Moves to stage 30 only when the Holder04 check passes, clearing the pending task and
            ''' restarting the update clock.
            ''' </summary>
            Public Sub ResetState()
                If Holder04.Run(Me, Holder04.Holder04Slot12) Then

                    Level = 30

                    _pendingTask = Nothing

                    _lastUpdate = Clock.GetTime(Clock.TimeOp)
                End If
            End Sub

            ''' <summary>
            ''' Uses the same Holder04 gate as ResetState, then stores the target and a fallback
            ''' position before moving to stage 50.
            ''' </summary>
            Public Sub Initialize(target As Entity, position As Vector3)
                If Not Holder04.Run(Me, Holder04.Holder04Slot12) Then
                    Exit Sub
                End If

                HeldEntity = target

                _lastPosition = position

                If VectorCompare.AreEqual(_lastPosition, Nothing, VectorCompare.EqualsOp) Then
                    ' A zero position is replaced by a point 25 along the forward axis in the
                    ' cached target's frame, plus 5 along the side vector added in world space.
                    _lastPosition = VectorOps.Combine(BoneOps.ToWorld(_targetEntity, FloatMath.Scale(VectorFactory.Create(VectorFactory.ForwardOp), 25.0F, FloatMath.ScaleOp), BoneOps.ToWorldOp), FloatMath.Scale(VectorFactory.Create(VectorFactory.SideOp), 5.0F, FloatMath.ScaleOp), VectorOps.AddOp)
                End If

                PedMotion.Start(CType(_targetEntity, Ped), 2.0, PedMotion.StartOp)

                CType(Context, PedContext).IsBlended = True

                Level = 50

                _pendingTask = Nothing

                _lastUpdate = Clock.GetTime(Clock.TimeOp)
            End Sub
        End Class

    End Class
End Class
End Namespace
