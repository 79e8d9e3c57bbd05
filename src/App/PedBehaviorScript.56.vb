' Runs a ped's per-update behaviour: PedContext.Update returns early while the target is busy or
' blocked, advances a two-step Fired state that limits vertical velocity, and turns the Offset4
' vector into horizontal velocity that either grows toward a follow direction or decays. Reset
' winds the Fired state back, or queues it when it cannot yet be cleared. BehaviorTimer runs a
' timed pickup attempt for its owning PedContext: pickup arms it, Tick checks elapsed time and
' reach on each update, and Stop disarms it. The shared helpers cast untyped list objects to their
' concrete List types so they can be counted, trimmed or cleared.
Namespace App
Partial Public Class PedBehaviorScript
    Inherits GTA.Script

    Partial Friend Class PedContext
        Private Shared Current As Object

        Friend Sub Update()
            Dim dtmNow As DateTime
            Dim tsElapsed As TimeSpan

            ' While IsActive2 is set, the camera step is the only work done this update.
            If IsActive2 Then
                CameraUtil.Apply(Me, CameraUtil.ApplyFn)
                Return
            End If

            ' Any one of these four target checks skips the rest of the update, so neither Fired
            ' handling nor movement runs while the target is busy.
            Dim blnBlocked As Boolean = ActionCheck.Check(Target, ActionCheck.BusyCheck) OrElse PedQuery.Query(Target, PedQuery.FirstStateFn) OrElse PedQuery.Query(Target, PedQuery.SecondStateFn) OrElse ActionCheck.Check(Target, ActionCheck.BlockCheck)
            If blnBlocked Then Return

            ' Fired runs 0 → 1 → 2: the first update after it is raised only promotes it to 2, and
            ' the Z-velocity adjustment starts on the next update.
            If Fired > 0 Then
                If Fired = 1 Then
                    Fired = 2
                ElseIf Fired = 2 Then
                    ' The vertical adjustment only happens once Distance3 exceeds CooldownTimer.
                    ' WindResistance and the current Z are passed through MathUtil.Limit, the
                    ' result is written back as Z, and X and Y stay unchanged.
                    If Distance3 > DirectCast(Config, PedSettings).CooldownTimer Then
                        Dim vctVelocity As GTA.Math.Vector3 = PositionReader.GetVector(Target, PositionReader.VelocityFn)
                        Dim dblFactor As Double = 1
                        If ActionRunner.Run(Me, ActionRunner.RunFn) Then
                            dblFactor = 1
                        End If
                        vctVelocity.Z = CSng(MathUtil.Limit(DirectCast(Config, PedSettings).WindResistance * dblFactor, vctVelocity.Z, MathUtil.LimitFn))
                        EntityActions.SetVector(Target, vctVelocity, EntityActions.VelocityFn)
                    End If
                End If

                dtmNow = ClockHelper.GetNow(ClockHelper.NowFn)
                tsElapsed = TimeMath.Subtract(dtmNow, LastUpdate3, TimeMath.SubtractFn)
                ' The camera is refreshed only when more than 200 ms have passed since
                ' LastUpdate3, for example at 250 ms but not at 150 ms.
                If TimeSpanMath.TotalMilliseconds(tsElapsed, TimeSpanMath.TotalMillisecondsFn) > 200 Then
                    CameraUtil.Apply(Me, CameraUtil.ApplyFn)
                End If

                ' A Reset that arrived while Fired was 1 set Queued. Once Fired reaches 2, each
                ' update ends here after the camera step, so no movement runs until Reset clears
                ' Fired.
                If Queued AndAlso Fired = 2 Then
                    CameraUtil.Apply(Me, CameraUtil.ApplyFn)
                    Return
                End If
            End If

            ' Follow mode needs the condition check, IsActive and IsFrozen all true. It keeps the
            ' ped moving even when Offset4 has fully decayed.
            Dim blnFollow As Boolean = ConditionChecker2.Check(Me, ConditionChecker2.CheckFn) AndAlso IsActive AndAlso IsFrozen
            ' Below a length of 0.01, Offset4 counts as zero, so an idle ped skips all movement
            ' work.
            Dim blnMoving As Boolean = VectorDistance2.Length(Offset4, VectorDistance2.LengthFn) > 0.01 OrElse blnFollow
            If Not blnMoving Then Return

            PedEffects.Apply(Me, Position, True, 1.0, PedEffects.ApplyFn)

            Dim blnCancel As Boolean = False
            ' When the ray cast fails, movement is cancelled only after more than 500 ms since
            ' LastSwitch, so a brief miss right after a switch does not stop the push.
            If Not RayCaster.Cast(DirectCast(Target, GTA.Entity), 1.0, GTA.IntersectOptions.Everything, 0.5, False, RayCaster.CastFn) Then
                dtmNow = ClockHelper.GetNow(ClockHelper.NowFn)
                tsElapsed = TimeMath.Subtract(dtmNow, LastSwitch, TimeMath.SubtractFn)
                blnCancel = TimeSpanMath.TotalMilliseconds(tsElapsed, TimeSpanMath.TotalMillisecondsFn) > 500
            End If
            If Not blnCancel Then
                blnCancel = Not ActionCheck.Check(Target, ActionCheck.ReadyCheck) OrElse PedQuery.Query(Target, PedQuery.ThirdStateFn) OrElse PedQuery.Query(Target, PedQuery.SecondStateFn)
            End If
            ' Cancelling zeroes Offset4, so movement resumes only after follow mode or other code
            ' gives it a length again.
            If blnCancel Then
                Offset4 = New GTA.Math.Vector3()
                Return
            End If

            ' Z is taken from the current velocity and left unchanged; only X and Y are replaced.
            ' For example, Position (0.5, -0.2, …) with an Offset4 length of 4 gives X = 2 and Y =
            ' -0.8.
            Dim vctNewVelocity As GTA.Math.Vector3 = PositionReader.GetVector(Target, PositionReader.VelocityFn)
            Dim dblStrength As Double = VectorDistance2.Length(Offset4, VectorDistance2.LengthFn)
            Dim vctDirection As GTA.Math.Vector3 = Position
            vctNewVelocity.X = CSng(vctDirection.X * dblStrength)
            vctNewVelocity.Y = CSng(vctDirection.Y * dblStrength)
            EntityActions.SetVector(Target, vctNewVelocity, EntityActions.VelocityFn)

            ' In follow mode Offset4 eases 10% of the way toward Position × 10 on each update.
            ' With Position (1,0,0) and Offset4 zero it becomes (1,0,0), then (1.9,0,0), and the
            ' easing stops once the length reaches 10.
            If blnFollow Then
                If VectorDistance2.Length(Offset4, VectorDistance2.LengthFn) < 10.0F Then
                    Offset4 = VectorOps.Combine(Offset4, FloatMath.Multiply(VectorOps.Combine(FloatMath.Multiply(vctDirection, 10.0F, FloatMath.MultiplyFn), Offset4, VectorOps.SubtractFn), 0.1F, FloatMath.MultiplyFn), VectorOps.AddFn)
                End If
            Else
                ' Outside follow mode Offset4 shrinks by 2% per update. From a length of 1, it
                ' takes about 228 updates to drop below the 0.01 threshold.
                Offset4 = FloatMath.Multiply(Offset4, 0.98F, FloatMath.MultiplyFn)
            End If
        End Sub

        ''' <summary>
        ''' Fired 2 returns to 0 right away. Fired 1 cannot be cleared yet, so Queued is set and
        ''' Update handles it once Fired reaches 2. Fired 0 is left as it is.
        ''' </summary>
        Public Sub Reset()
            If Fired = 2 Then
                Fired = 0
            ElseIf Fired > 0 Then
                Queued = True
            End If
        End Sub

        Friend Shared Function HasNoCurrent() As Boolean
            Return Current Is Nothing
        End Function

        Friend Shared Function GetCurrent() As PedContext
            Return DirectCast(Current, PedContext)
        End Function

        ''' <summary>
        ''' Each list helper DirectCasts its Object argument to one specific List type. Passing any
        ''' other list type throws InvalidCastException, Nothing throws NullReferenceException, and
        ''' a bad index in the RemoveAt helpers throws ArgumentOutOfRangeException.
        ''' </summary>
        Friend Shared Function GetMarkerCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of StateBase)).Count
        End Function

        Friend Shared Function GetTimedRecordCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of PedRecord)).Count
        End Function

        Friend Shared Sub RemoveTimedRecordAt(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of PedRecord)).RemoveAt(pIndex)
        End Sub

        Friend Shared Function GetIntCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of Integer)).Count
        End Function

        Friend Shared Function GetEntityCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of GTA.Entity)).Count
        End Function

        Friend Shared Sub RemoveEntityAt(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of GTA.Entity)).RemoveAt(pIndex)
        End Sub

        Friend Shared Sub ClearEntities(pList As Object)
            DirectCast(pList, List(Of GTA.Entity)).Clear()
        End Sub

        Friend Shared Function GetBeaconCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of Beacon)).Count
        End Function

        Friend Shared Sub RemoveBeaconAt(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of Beacon)).RemoveAt(pIndex)
        End Sub

        Friend Shared Sub ClearInts(pList As Object)
            DirectCast(pList, List(Of Integer)).Clear()
        End Sub

        Friend Shared Function GetStringCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of String)).Count
        End Function

        Friend Shared Function GetDecalCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of Game.Animation.TDecalTypes)).Count
        End Function

        Friend Shared Sub ClearWaypoints(pList As Object)
            DirectCast(pList, List(Of ActionQueueEntry)).Clear()
        End Sub

        Friend Shared Sub RemoveMarkerAt(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of StateBase)).RemoveAt(pIndex)
        End Sub

        Friend Shared Sub ClearMarkers(pList As Object)
            DirectCast(pList, List(Of StateBase)).Clear()
        End Sub

        Friend Shared Function GetWaypointCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of ActionQueueEntry)).Count
        End Function

        Friend Shared Sub ApplyActionMode(pTarget As Object, pEntity As Object, pMode As BlipTarget.TMode)
            DirectCast(pTarget, BlipTarget).Execute(DirectCast(pEntity, GTA.Entity), pMode)
        End Sub

        ''' <summary>
        ''' State 0 means idle and State 1 means a pickup attempt is in progress. Subject, Gentle
        ''' and StartedAt are only meaningful while State is above 0.
        ''' </summary>
        Friend Class BehaviorTimer
            Private Owner As Object
            Private State As Byte
            Private StartedAt As DateTime
            Private Subject As Object
            Private Gentle As Boolean
            Private Shared Active As Object

            Public Sub New(pOwner As PedContext)
                Owner = pOwner
            End Sub

            Public Function HasPhase() As Boolean
                Return State > 0
            End Function

            ''' <summary>
            ''' Tick does nothing while idle. Holder12 slot 06 is invoked when the attempt is older
            ''' than 2000 ms, when the owner's target is no longer ready, or when Subject no longer
            ''' exists.
            ''' </summary>
            Public Sub Tick()
                If State > 0 Then
                    Dim dtmNow As DateTime = ClockHelper.GetNow(ClockHelper.NowFn)
                    Dim tsElapsed As TimeSpan = TimeMath.Subtract(dtmNow, StartedAt, TimeMath.SubtractFn)
                    Dim blnAbort As Boolean = TimeSpanMath.TotalMilliseconds(tsElapsed, TimeSpanMath.TotalMillisecondsFn) > 2000 OrElse Not ActionCheck.Check(DirectCast(Owner, PedContext).Target, ActionCheck.ReadyCheck)

                    If blnAbort Then
                        Holder12.Invoke(Me, Holder12.Holder12Slot06)
                    ElseIf State = 1 Then
                        If Not EntityChecker.Check(DirectCast(Subject, GTA.Entity), EntityChecker.ExistsFn) Then
                            Holder12.Invoke(Me, Holder12.Holder12Slot06)
                        ElseIf NativeVisibility.IsInReach(Owner, DirectCast(Subject, GTA.Entity), 2.0, NativeVisibility.IsInReachFn) Then
                            CameraControl.SetHeading(DirectCast(Owner, PedContext).Target, CSng(DirectionMath.ToHeading(VectorMath.Normalize(VectorOps.Combine(PositionReader.GetVector(Subject, PositionReader.PositionFn), PositionReader.GetVector(DirectCast(Owner, PedContext).Target, PositionReader.PositionFn), VectorOps.SubtractFn), VectorMath.NormalizeFn), DirectionMath.ToHeadingFn)), CameraControl.SetHeadingFn)
                            DirectCast(DirectCast(Owner, PedContext).Data, Grabbing.GrabController).IsSwitching = True
                            DirectCast(DirectCast(Owner, PedContext).Data, Grabbing.GrabController).IsLocked = True
                            Holder20.Invoke(DirectCast(Owner, PedContext).Data, DirectCast(Subject, GTA.Entity), False, False, False, Gentle, Holder20.Holder20Slot01)
                            Holder12.Invoke(Me, Holder12.Holder12Slot06)
                        ElseIf Not Holder19.Invoke(Owner, PositionReader.GetVector(Subject, PositionReader.PositionFn), DirectCast(Subject, GTA.Entity), 80, 1.0, True, Holder19.Holder19Slot01) Then
                            Holder12.Invoke(Me, Holder12.Holder12Slot06)
                        Else
                            DirectCast(DirectCast(Owner, PedContext).Data, Grabbing.GrabController).LastUpdate = ClockHelper.GetNow(ClockHelper.NowFn)
                        End If
                    End If
                End If
            End Sub

            ''' <summary>
            ''' A new attempt starts only when State is 0 and the target exists, so a second call
            ''' during an attempt is ignored.
            ''' </summary>
            Public Sub pickup(pTarget As GTA.Entity, pGently As Boolean)
                Dim blnValid As Boolean = State = 0 AndAlso EntityChecker.Check(pTarget, EntityChecker.ExistsFn)
                If Not blnValid Then Return

                Dim blnRefused As Boolean = pGently AndAlso Not DirectCast(Owner, PedContext).AllowMove
                If blnRefused Then Return

                ' Kind checks are skipped only for a gentle pickup of a first-kind target. A
                ' first-kind target picked up roughly needs AllowAttack, and a second-kind target
                ' needs AllowRun either way. Any other target needs no permission here.
                Dim blnCheckKind As Boolean = Not pGently OrElse Not EntityChecker.Check(pTarget, EntityChecker.FirstKindFn)
                If blnCheckKind Then
                    If EntityChecker.Check(pTarget, EntityChecker.FirstKindFn) Then
                        If Not DirectCast(Owner, PedContext).AllowAttack Then Return
                    ElseIf EntityChecker.Check(pTarget, EntityChecker.SecondKindFn) Then
                        If Not DirectCast(Owner, PedContext).AllowRun Then Return
                    End If
                End If

                State = 1
                Subject = pTarget
                Gentle = pGently

                ' The owner's data is prepared only when it is not already held, so an attempt
                ' made while something is held leaves that state alone.
                If Not ActionCheck.Check(DirectCast(Owner, PedContext).Data, ActionCheck.HeldCheck) Then
                    PedStateHelper.Prepare(DirectCast(Owner, PedContext).Data, True, True, True, False, False, PedStateHelper.PrepareFn)
                End If

                ' StartedAt is set after preparation, so Tick's 2000 ms limit counts from the end
                ' of pickup.
                StartedAt = ClockHelper.GetNow(ClockHelper.NowFn)
            End Sub

            ''' <summary>
            ''' Stop is the only member shown that returns State to 0. It calls Holder12 slot 07 on
            ''' the owner only when an attempt was actually running.
            ''' </summary>
            Public Sub [Stop]()
                If State > 0 Then
                    State = 0
                    Holder12.Invoke(Owner, Holder12.Holder12Slot07)
                End If
            End Sub

            Friend Shared Function IsIdle() As Boolean
                Return Active Is Nothing
            End Function

            Friend Shared Function GetActive() As BehaviorTimer
                Return DirectCast(Active, BehaviorTimer)
            End Function
        End Class

        Friend Class PedRecord
            Public Key As Object
            Public Stamp As DateTime
            Friend Shared Instance As Object

            Public Sub New()
                Diagnostics2.Run(Diagnostics2.FirstFn)
                Diagnostics2.Run(Diagnostics2.SecondFn)
                ' Stamp records the time of construction, so a record's age is measured from when
                ' it was created.
                Stamp = ClockHelper.GetNow(ClockHelper.NowFn)
            End Sub

            Friend Shared Function HasNoInstance() As Boolean
                Return Instance Is Nothing
            End Function

            Friend Shared Function GetInstance() As PedRecord
                Return DirectCast(Instance, PedRecord)
            End Function
        End Class

        Partial Public Class PedWatcher
            Private Parent As Object
            Private Level As Byte
            Private Since As DateTime
            Private Tag As Object
            Private Anchor As GTA.Math.Vector3
            Private Enabled As Boolean
            Private Origin As GTA.Math.Vector3
            Friend Shared [Shared] As Object

            Public Sub New(pOwner As PedContext)
                Diagnostics2.Run(Diagnostics2.FirstFn)
                Diagnostics2.Run(Diagnostics2.SecondFn)
                Parent = Nothing
                Level = 0
                ' A new watcher starts enabled, with Level 0 (so IsActive is False) and a zero
                ' Origin.
                Enabled = True
                Origin = New GTA.Math.Vector3()
                Parent = pOwner
            End Sub

            Public Function IsActive() As Boolean
                Return Level > 0
            End Function
        End Class
    End Class
End Class
End Namespace
