' Runs one tick of a state machine keyed by the integer Level. It moves through stages 1 to 12,
' the 30 to 40 range and 50 to 51, and ends the task through Dispatcher.Finish when a target,
' entity or timer condition fails. Each stage change shown here stamps _lastChangeTime, and that
' stamp drives the timeouts, so a new transition must reset it too. Stage 50 creates a BlipRecord
' in _cachedEntity, and later ticks read it at the top of the method to spawn effects. Shared
' state lives on the PedContext from Context, mainly its Data cast to a GrabController and its
' rate and flag properties.
Namespace App

    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Public Class AimTask
                Inherits StateBase

                ''' <summary>
                ''' Called every update. After invoking Holder12 it refreshes _targetEntity from the
                ''' context before any stage logic, so every check below sees this tick's target.
                ''' </summary>
                <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
                Public Overrides Sub UpdateTarget()
                    ' These are scratch locals reused across branches. currentTime and elapsed are
                    ' recomputed just before each timeout comparison, so neither carries meaning
                    ' from one check to the next.
                    Dim currentTime As DateTime
                    Dim elapsed As TimeSpan
                    Dim effectPosition As GTA.Math.Vector3
                    Dim flags As Game.Animation.animFlags
                    Dim direction As GTA.Math.Vector3

                    Holder12.Invoke(Me, Holder12.Holder12Slot18)
                    _targetEntity = DirectCast(Context, PedContext).Target

                    ' A target rejected by PedQuery.Check or by ActionCheck.SecondCheck ends the
                    ' task with True before any stage or effect logic runs.
                    If PedQuery.Check(_targetEntity, PedQuery.CheckSource) OrElse Not ActionCheck.Check(_targetEntity, ActionCheck.SecondCheck) Then
                        Dispatcher.Finish(Me, True, Dispatcher.FinishSource)
                        Return
                    End If

                    ' The effect block needs a cached record that is not finished and is flagged
                    ' pending. The pending flag is cleared at once, even when a missing attachee
                    ' or the 50 ms gate then suppresses the spawn, so each pending flag yields at
                    ' most one burst. Example: a flag raised 30 ms after the last burst is
                    ' consumed without effects.
                    If _cachedEntity IsNot Nothing AndAlso Not DirectCast(_cachedEntity, Game.Animation.BlipRecord).IsFinished Then
                        If DirectCast(_cachedEntity, Game.Animation.BlipRecord).IsPending Then
                            DirectCast(_cachedEntity, Game.Animation.BlipRecord).IsPending = False

                            If HeldPed IsNot Nothing AndAlso EntityChecker.Exists(DirectCast(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, GTA.Entity), EntityChecker.ExistsSource) Then
                                currentTime = ClockHelper.GetNow(ClockHelper.NowSource)
                                elapsed = TimeMath.Subtract(currentTime, _cooldownStart, TimeMath.SubtractSource)

                                If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsSource) > 50.0 Then
                                    ' _cooldownStart is reset before the ModelLoader check. A
                                    ' burst skipped because the model is not ready still starts a
                                    ' new 50 ms window.
                                    _cooldownStart = ClockHelper.GetNow(ClockHelper.NowSource)

                                    If ModelLoader.IsReady(ModelLoader.IsReadySource) Then
                                        effectPosition = PositionReader.GetPosition(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, PositionReader.PositionSource)
                                        ' All three spawns share one position read from the
                                        ' attachee and transformed the same way. The first two
                                        ' differ only in X rotation (-90 versus 90), and the third
                                        ' reuses 90 with a different first text key.
                                        ExplosionSpawner.Spawn(DirectCast(Game.Animation.EffectAnchor, GTA.Entity), TextTable.GetText(96062, TextTable.TextSource), TextTable.GetText(20754, TextTable.TextSource), VectorMath.Transform(effectPosition, VectorMath.SecondTransform), New GTA.Math.Vector3(-90.0F, 0.0F, 0.0F), 1.0, 1.0, ExplosionSpawner.SpawnSource)
                                        ExplosionSpawner.Spawn(DirectCast(Game.Animation.EffectAnchor, GTA.Entity), TextTable.GetText(96062, TextTable.TextSource), TextTable.GetText(20754, TextTable.TextSource), VectorMath.Transform(effectPosition, VectorMath.SecondTransform), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, ExplosionSpawner.SpawnSource)
                                        ExplosionSpawner.Spawn(DirectCast(Game.Animation.EffectAnchor, GTA.Entity), TextTable.GetText(54590, TextTable.TextSource), TextTable.GetText(20754, TextTable.TextSource), VectorMath.Transform(effectPosition, VectorMath.SecondTransform), New GTA.Math.Vector3(90.0F, 0.0F, 0.0F), 1.0, 1.0, ExplosionSpawner.SpawnSource)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' At Level 0 all stage logic is skipped and only the final cleanup check runs,
                    ' which does nothing at 0.
                    If Level > 0 Then

                        ' Stages below 30 need HeldEntity to exist and end with False otherwise.
                        ' Stages from 30 up, including 50 and 51, keep running without it.
                        If Not EntityChecker.Exists(DirectCast(HeldEntity, GTA.Entity), EntityChecker.ExistsSource) AndAlso Level < 30 Then
                            Dispatcher.Finish(Me, False, Dispatcher.FinishSource)
                            Return
                        End If

                        ' Every stage above 1 gets a 2000 ms limit measured from the last stage
                        ' change, so a stage that does not advance within two seconds ends the
                        ' task with True. Stage 51's own 1000 ms limit is always reached first.
                        If Level > 1 Then
                            currentTime = ClockHelper.GetNow(ClockHelper.NowSource)
                            elapsed = TimeMath.Subtract(currentTime, _lastChangeTime, TimeMath.SubtractSource)

                            If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsSource) > 2000.0 Then
                                Dispatcher.Finish(Me, True, Dispatcher.FinishSource)
                                Return
                            End If

                            DirectCast(Context, PedContext).IsBlended = True
                            ' This branch runs only when Level is above 1, so IsCalm is always set
                            ' to False here.
                            DirectCast(Context, PedContext).IsCalm = Level < 2

                            ' Outside stages 34 and 35, the three rates decay geometrically by 5%
                            ' per tick. After 20 ticks each is about 0.95^20 ≈ 0.36 of its
                            ' starting value.
                            If Level < 34 OrElse Level > 35 Then
                                DirectCast(Context, PedContext).IsAutoLevel = True
                                DirectCast(Context, PedContext).ClimbRate *= 0.95
                                DirectCast(Context, PedContext).HeightAboveGround *= 0.95
                                DirectCast(Context, PedContext).DescentRate *= 0.95
                            End If
                        End If

                        Select Case Level
                            Case 1
                                ' _aimPoint2 is recomputed every tick in stage 1 from the target's
                                ' current position combined with the Holder24 result.
                                _aimPoint2 = VectorMath.Transform(VectorOps.Combine(Holder24.Invoke(Me, False, 1.0, Holder24.Holder24Slot01), PositionReader.GetPosition(_targetEntity, PositionReader.PositionSource), VectorOps.FirstOperation), VectorMath.FirstTransform)

                                ' The Exists conjunct always holds here, because stage 1 is below
                                ' 30 and a missing HeldEntity has already finished the task above.
                                ' The first branch is therefore taken whenever
                                ' NativeVisibility.IsNear reports false for distance 2.0.
                                If Not NativeVisibility.IsNear(Context, DirectCast(HeldEntity, GTA.Entity), 2.0, NativeVisibility.IsNearSource) AndAlso EntityChecker.Exists(DirectCast(HeldEntity, GTA.Entity), EntityChecker.ExistsSource) Then
                                    ' In that branch, a False from Holder19.Invoke ends the task
                                    ' with True, while True keeps stage 1 for the next tick.
                                    If Not Holder19.Invoke(Context, Holder24.Invoke(Me, True, 1.0, Holder24.Holder24Slot01), DirectCast(HeldEntity, GTA.Entity), 80, 1.0, True, Holder19.Holder19Slot01) Then
                                        Dispatcher.Finish(Me, True, Dispatcher.FinishSource)
                                        Return
                                    End If
                                ElseIf ActionCheck.Check(DirectCast(Context, PedContext).Data, ActionCheck.FirstCheck) Then
                                    Level = 2
                                    FollowTasks.Invoke(DirectCast(Context, PedContext).Owner, DirectCast(HeldEntity, GTA.Entity), False, FollowTasks.FollowSource)
                                    _lastChangeTime = ClockHelper.GetNow(ClockHelper.NowSource)
                                Else
                                    Level = 3
                                    HeldEntity = DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Target
                                    _lastChangeTime = ClockHelper.GetNow(ClockHelper.NowSource)
                                End If

                            Case 2
                                ' Stage 2 waits until the check, the first action and the Holder04
                                ' query all report false. It then makes the same move to stage 3
                                ' as the else branch of stage 1.
                                If Not ActionCheck.Check(DirectCast(Context, PedContext).Data, ActionCheck.FirstCheck) AndAlso Not ActionRunner.IsRunning(DirectCast(Context, PedContext).Data, ActionRunner.FirstAction) AndAlso Not Holder04.Invoke(DirectCast(Context, PedContext).Owner, Holder04.Holder04Slot16) Then
                                    Level = 3
                                    HeldEntity = DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Target
                                    _lastChangeTime = ClockHelper.GetNow(ClockHelper.NowSource)
                                End If

                            Case 3
                                If DirectCast(Context, PedContext).IsActive2 Then
                                    Holder04.Invoke(Context, Holder04.Holder04Slot13)
                                End If

                                currentTime = ClockHelper.GetNow(ClockHelper.NowSource)
                                elapsed = TimeMath.Subtract(currentTime, _lastChangeTime, TimeMath.SubtractSource)

                                ' Stage 3 advances after 300 ms or as soon as the grab
                                ' controller's Target exists, whichever comes first, and sets the
                                ' animator's IsGrabActive on the way.
                                If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsSource) > 300.0 OrElse EntityChecker.Exists(DirectCast(DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Target, GTA.Entity), EntityChecker.ExistsSource) Then
                                    Level = 4
                                    DirectCast(DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Actor, Grabbing.GrabController.GrabAnimator).IsGrabActive = True
                                    _lastChangeTime = ClockHelper.GetNow(ClockHelper.NowSource)
                                End If

                            ' Stages 4 to 9 and 30 to 40 are handed to Holder27 with different
                            ' slots. Any Level change made there is seen by the cleanup check at
                            ' the end of this same call.
                            Case 4 To 9
                                Holder27.Invoke(Me, Holder27.Holder27Slot02)

                            Case 10
                                If DirectCast(Context, PedContext).IsActive2 Then
                                    Holder04.Invoke(Context, Holder04.Holder04Slot14)
                                End If

                                ' Stage 10 replays the clip every tick until EntityCheck passes
                                ' with argument 1.0. It then moves to 11 and sets the clip speed
                                ' to 1.2.
                                If Not EntityCheck.Check(DirectCast(_targetEntity, GTA.Entity), TextTable.GetText(14694, TextTable.TextSource), TextTable.GetText(96300, TextTable.TextSource), 1.0, EntityCheck.AnimCheckSource) Then
                                    flags = Game.Animation.animFlags.unk2_air

                                    If DirectCast(Context, PedContext).IsActive2 Then
                                        ' When IsActive2 is set, the raw value 48 replaces
                                        ' unk2_air rather than being combined with it.
                                        flags = CType(48, Game.Animation.animFlags)
                                    End If

                                    PedAnimator.Play(DirectCast(_targetEntity, GTA.Ped), TextTable.GetText(14694, TextTable.TextSource), TextTable.GetText(96300, TextTable.TextSource), 4.0, flags, False, 1.0, 0.29, True, "", -8.0, -1, False, PedAnimator.PlaySource)
                                Else
                                    Level = 11
                                    EntityAnimator.SetSpeed(DirectCast(_targetEntity, GTA.Entity), TextTable.GetText(14694, TextTable.TextSource), TextTable.GetText(96300, TextTable.TextSource), 1.2, EntityAnimator.SetSpeedSource)
                                    _lastChangeTime = ClockHelper.GetNow(ClockHelper.NowSource)
                                End If

                            Case 11
                                If DirectCast(Context, PedContext).IsActive2 Then
                                    Holder04.Invoke(Context, Holder04.Holder04Slot14)
                                End If

                                ' Stages 11 and 12 poll the same clip with thresholds
                                ' 0.316659958347678 and 0.336659958347678, exactly 0.02 apart.
                                ' Each acts once EntityCheck stops passing.
                                If Not EntityCheck.Check(DirectCast(_targetEntity, GTA.Entity), TextTable.GetText(14694, TextTable.TextSource), TextTable.GetText(96300, TextTable.TextSource), 0.316659958347678, EntityCheck.AnimCheckSource) Then
                                    Level = 12
                                    ' Stage 11's exit releases the attachee and takes a direction
                                    ' from the target's heading. That direction is scaled by 10
                                    ' for AttachmentFactory.Apply at SKEL_ROOT and by 5 for
                                    ' Drawer.Draw.
                                    EntityCleanup.Release(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, EntityCleanup.ReleaseSource)
                                    direction = GeometryHelper.ToDirection(HeadingGetter.GetHeading(_targetEntity, HeadingGetter.HeadingSource), GeometryHelper.DirectionSource)
                                    AttachmentFactory.Apply(DirectCast(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, GTA.Entity), FloatMath.Scale(direction, 10.0F, FloatMath.ScaleSource), 250, GTA.Bone.SKEL_ROOT, "", AttachmentFactory.ApplySource)
                                    Drawer.Draw(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, FloatMath.Scale(direction, 5.0F, FloatMath.ScaleSource), VectorOps.Combine(VectorFactory.Create(VectorFactory.FirstSource), VectorFactory.Create(VectorFactory.SecondSource), VectorOps.SecondOperation), Drawer.DrawSource)
                                    _lastChangeTime = ClockHelper.GetNow(ClockHelper.NowSource)
                                End If

                            Case 12
                                If DirectCast(Context, PedContext).IsActive2 Then
                                    Holder04.Invoke(Context, Holder04.Holder04Slot14)
                                End If

                                If Not EntityCheck.Check(DirectCast(_targetEntity, GTA.Entity), TextTable.GetText(14694, TextTable.TextSource), TextTable.GetText(96300, TextTable.TextSource), 0.336659958347678, EntityCheck.AnimCheckSource) Then
                                    ' Level stays 12 after Finish, and the cleanup check below
                                    ' does not apply to 12.
                                    Dispatcher.Finish(Me, False, Dispatcher.FinishSource)
                                End If

                            Case 30 To 40
                                Holder27.Invoke(Me, Holder27.Holder27Slot03)

                            Case 50
                                ' Stage 50 runs once: it switches to 51 immediately and points the
                                ' grab controller at the attachee. It then moves toward HeldEntity
                                ' if that exists, otherwise toward _aimPoint, at 3.0 times the
                                ' configured Weight (Weight 1.5 gives 4.5). The boolean argument
                                ' comes from a 50/50 draw on Chance.
                                Level = 51
                                DirectCast(Context, PedContext).IsBlended = True
                                DirectCast(DirectCast(Context, PedContext).Data, Grabbing.GrabController).Target = DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee

                                If EntityChecker.Exists(DirectCast(HeldEntity, GTA.Entity), EntityChecker.ExistsSource) Then
                                    ChaseTasks.GoToEntity(DirectCast(Context, PedContext).Data, DirectCast(HeldEntity, GTA.Entity), 3.0 * DirectCast(DirectCast(Context, PedContext).Config, PedSettings).Weight, Chance.NextValue(PedBehaviorScript.ChannelHandle, Chance.NextValueSource) < 0.5, True, 200, New GTA.Math.Vector3(), ChaseTasks.GoToEntitySource)
                                Else
                                    MoveTasks.GoToPoint(DirectCast(Context, PedContext).Data, _aimPoint, 3.0 * DirectCast(DirectCast(Context, PedContext).Config, PedSettings).Weight, Chance.NextValue(PedBehaviorScript.ChannelHandle, Chance.NextValueSource) < 0.5, True, MoveTasks.GoToPointSource)
                                End If

                                ' The record created here is the one the effect block at the top
                                ' reads on later ticks. It is also added to the shared
                                ' TrackedRecords list, so each pass through stage 50 adds one more
                                ' entry.
                                _cachedEntity = New Game.Animation.BlipRecord(DirectCast(DirectCast(HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Attachee, GTA.Entity), DirectCast(_targetEntity, GTA.Ped))
                                DirectCast(_cachedEntity, Game.Animation.BlipRecord).Range = 25.0
                                DirectCast(_cachedEntity, Game.Animation.BlipRecord).Scale = 1.0
                                DirectCast(_cachedEntity, Game.Animation.BlipRecord).Rate = 0.25
                                PedBehaviorScript.TrackedRecords.Add(DirectCast(_cachedEntity, Game.Animation.BlipRecord))
                                _lastChangeTime = ClockHelper.GetNow(ClockHelper.NowSource)

                            Case 51
                                DirectCast(Context, PedContext).IsBlended = True
                                currentTime = ClockHelper.GetNow(ClockHelper.NowSource)
                                elapsed = TimeMath.Subtract(currentTime, _lastChangeTime, TimeMath.SubtractSource)

                                ' Stage 51 ends with False after 1000 ms, or sooner if the second
                                ' action on Data stops running.
                                If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsSource) > 1000.0 OrElse Not ActionRunner.IsRunning(DirectCast(Context, PedContext).Data, ActionRunner.SecondAction) Then
                                    Dispatcher.Finish(Me, False, Dispatcher.FinishSource)
                                End If

                        End Select

                    End If

                    ' This check runs after the switch, so a Level set this tick, for example by
                    ' Holder27 in the 30 to 40 range, takes effect at once. Levels 35 to 40 do not
                    ' set the flag.
                    If Level >= 30 AndAlso Level <= 34 Then
                        DirectCast(Context, PedContext).IsCleanupPending = True
                    End If

                End Sub

            End Class

        End Class

    End Class

End Namespace
