' Drives one ped's combat behaviour: choosing which attached state to act on next, scaling and
' applying damage, playing attack effects, and a timed knock-down sequence. GetNearestTarget keeps
' LastAnchor until it detaches, then refills the Targets queue and takes its head. ApplyDamage and
' GetHitScale use the shared clock with stored timestamps (_lastCheckTime3, LastHitTime).
' UpdateState2 is polled repeatedly: _phase and _startTime3 carry the ragdoll sequence across
' calls, and _damage is shared with TryRagdoll.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            ''' <summary>
            ''' Returns LastAnchor while it is still attached; otherwise picks the next one from the
            ''' Targets queue, refilling the queue when it is empty.
            ''' </summary>
            Private Function GetNearestTarget() As StateBase
                If LastAnchor Is Nothing OrElse Not CType(LastAnchor, StateBase).IsAttached Then
                    PromptApi.Reset(Me, PromptApi.ResetCall)
                    ' Collects only the exit actions that are currently attached; if none count,
                    ' Candidate is used as the sole fallback.
                    Dim Found As New List(Of StateBase)
                    For Each Action As StateBase In ExitActions
                        If Action.IsAttached Then Found.Add(Action)
                    Next

                    If GetMarkerCount(Found) = 0 Then Found.Add(CType(Candidate, StateBase))

                    If GetMarkerCount(Targets) = 0 Then
                        ' Fills Targets with entries drawn by index from Found until its size
                        ' matches GetMarkerCount(Found); indices already queued are skipped, so
                        ' each entry is queued once.
                        While Targets.Count < GetMarkerCount(Found)
                            Dim Index As Integer = ArrayHelper.NextIndex(ChannelHandle, 0, Found.Count, ArrayHelper.NextIndexCall)
                            If Not Targets.Contains(Found(Index)) Then Targets.Add(Found(Index))
                        End While
                    End If

                    ' Takes the head of the queue and removes it, so later refreshes step through
                    ' the remaining queued entries.
                    LastAnchor = Targets(0)
                    RemoveMarkerAt(Targets, 0)
                End If

                Return CType(LastAnchor, StateBase)
            End Function

            ''' <summary>
            ''' Grows linearly with time since LastHitTime and caps at 1: elapsed ms / 2000, so 500
            ''' ms gives 0.25 and anything from 2000 ms on gives 1.
            ''' </summary>
            Public Function GetHitScale() As Double
                Dim ResurrectionTimeSec As Double = 1
                Dim CurrentTime As Date = Clock.GetNow(Clock.GetNowCall)
                Dim Elapsed As TimeSpan = TimeMath.Subtract(CurrentTime, LastHitTime, TimeMath.SubtractCall)
                Return MathUtil.Min(ResurrectionTimeSec, TimeSpanMath.TotalMilliseconds(Elapsed, TimeSpanMath.TotalMillisecondsCall) / 2000, MathUtil.MinCall)
            End Function

            Private Function FindTargetWithAttack(Action As TSpecialAttack) As StateBase
                For Each SpecialAttack As StateBase In Candidates
                    If ValueComparer.AreEqual(SpecialAttack.Index, PedPropertyGetter.GetAttack(Me, PedPropertyGetter.GetAttackCall), False, ValueComparer.AreEqualCall) Then
                        Return SpecialAttack
                    End If
                Next

                Return Nothing
            End Function

            ''' <summary>
            ''' Setup runs only while IsEnabled is set, and clearing it first means a second call
            ''' skips straight to ActionRunner.Run. When KnockedDown is set, the method returns
            ''' False without rolling damage, playing an effect or running the action.
            ''' </summary>
            Public Function PlayAttackAnimation(ForceUnragdoll As Boolean) As Boolean
                If IsEnabled Then
                    IsEnabled = False
                    If KnockedDown Then Return False

                    _damageScale = Chance.Roll(Me, Chance.DamageScaleRoll)
                    CType(_attackTask, Menu.ScriptHost.Incidents).IsVisibleBody = True

                    ' Each special attack type has its own effect slot and play mode; any other
                    ' attack uses SecondaryHandle with the default mode.
                    If ValueComparer.AreEqual(PedPropertyGetter.GetAttack(Me, PedPropertyGetter.GetAttackCall), TSpecialAttack.melee_groundPunch, False, ValueComparer.AreEqualCall) Then
                        EffectPlayer.Play(_groundPunchEffect, CType(CachedEntity, GTA.Entity), BasePosition2, EffectPlayer.PlayGroundPunch)
                    ElseIf ValueComparer.AreEqual(PedPropertyGetter.GetAttack(Me, PedPropertyGetter.GetAttackCall), TSpecialAttack.melee_groundPunch_standing, False, ValueComparer.AreEqualCall) Then
                        EffectPlayer.Play(_maskSlot, CType(CachedEntity, GTA.Entity), BasePosition2, EffectPlayer.PlayStanding)
                    ElseIf ValueComparer.AreEqual(PedPropertyGetter.GetAttack(Me, PedPropertyGetter.GetAttackCall), TSpecialAttack.melee_groundPunch_standing_grab, False, ValueComparer.AreEqualCall) Then
                        EffectPlayer.Play(_glassesSlot, CType(CachedEntity, GTA.Entity), BasePosition2, EffectPlayer.PlayStanding)
                    ElseIf ValueComparer.AreEqual(PedPropertyGetter.GetAttack(Me, PedPropertyGetter.GetAttackCall), TSpecialAttack.melee_upperTakeDown, False, ValueComparer.AreEqualCall) Then
                        EffectPlayer.Play(_shirtSlot, CType(CachedEntity, GTA.Entity), BasePosition2, EffectPlayer.PlayTakeDown)
                    ElseIf ValueComparer.AreEqual(PedPropertyGetter.GetAttack(Me, PedPropertyGetter.GetAttackCall), TSpecialAttack.melee_upperTakeDownGroundPunch, False, ValueComparer.AreEqualCall) Then
                        EffectPlayer.Play(_groundEffect, CType(CachedEntity, GTA.Entity), BasePosition2, EffectPlayer.PlayGround)
                    Else
                        EffectPlayer.Play(SecondaryHandle, CType(CachedEntity, GTA.Entity), BasePosition2, EffectPlayer.PlayDefault)
                    End If
                End If

                Return ActionRunner.Run(Me, ActionRunner.RunCall)
            End Function

            ''' <summary>
            ''' True as soon as any step of any target is active; with no targets or no steps the
            ''' result is False.
            ''' </summary>
            Public Function HasHitTarget() As Boolean
                For Each Action As StateBase In AllTargets
                    For Each Hit As StateBase.HitRecord In Action.Steps
                        If Hit.IsActive Then Return True
                    Next
                Next

                Return False
            End Function

            ''' <summary>
            ''' ForcePerLT = -1 means roll a fresh value. A null Attacker defaults to the current
            ''' Target.
            ''' </summary>
            Public Sub ApplyDamage(Ped As GTA.Ped, Amount As Integer, Optional Attacker As GTA.Ped = Nothing, Optional ApplyForce As Boolean = True, Optional ForcePerLT As Double = -1)
                ' Uses Altitude while the context is active, AltitudeTarget otherwise.
                Dim Scale As Double = CType(Config, PedSettings).Altitude
                If Not IsActive Then
                    Scale = CType(Config, PedSettings).AltitudeTarget
                End If

                If EntityComparer.Compare(Attacker, Nothing, EntityComparer.EntityEquals) Then
                    Attacker = CType(Target, GTA.Ped)
                End If

                If ForcePerLT = -1 Then
                    ForcePerLT = Chance.Roll(Me, Chance.ForceRoll)
                End If

                ' Force is the rounded product, e.g. Amount 50, Scale 2, ForcePerLT 1.5 gives 150.
                Dim Force As Integer = CInt(MathUtil2.Round(Amount * Scale * ForcePerLT, MathUtil2.RoundCall))

                ' When the victim is the player's character and its health value is below 600,
                ' hits are throttled to one per 500 ms. The pushback force is turned off, and the
                ' amount is passed through IntMath.Limit with 10.
                If EntityComparer.Compare(Ped, ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.GetPlayerCall), ModelLookup.GetCharacterCall), EntityComparer.PedEquals) AndAlso EntityKeys.ReadInt(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.GetPlayerCall), ModelLookup.GetCharacterCall), EntityKeys.HealthKey) < 600 Then
                    Dim CurrentTime As Date = Clock.GetNow(Clock.GetNowCall)
                    Dim Elapsed As TimeSpan = TimeMath.Subtract(CurrentTime, _lastCheckTime3, TimeMath.SubtractCall)
                    ' Leaving here drops the hit entirely, and _lastCheckTime3 keeps its old
                    ' value, so the 500 ms window is measured from the last hit that went through.
                    If TimeSpanMath.TotalMilliseconds(Elapsed, TimeSpanMath.TotalMillisecondsCall) < 500 Then Exit Sub

                    ApplyForce = False
                    Force = IntMath.Limit(10, Force, IntMath.LimitCall)
                    _lastCheckTime3 = Clock.GetNow(Clock.GetNowCall)
                End If

                ' For a tracked ped, its entry's alert is set to False before the damage is
                ' applied.
                If EntityFilter.IsTracked(Me, Ped, EntityFilter.IsTrackedCall) Then
                    Dim Entry As ConvoyMember = FindEntry(Ped)
                    AlertSystem.SetAlert(Entry, False, AlertSystem.SetAlertCall)
                End If

                DamageHelper.Apply(Ped, Force, Attacker, ApplyForce, DamageHelper.ApplyCall)
            End Sub

            Friend Sub ReactToHit(Entity As GTA.Entity, Vector As GTA.Math.Vector3, DisabledControlThisFrame As Boolean)

            End Sub

            ''' <summary>
            ''' State machine polled each tick. Phase 0 waits for the target's state value to go
            ''' negative while _damage exceeds 500. Phase 1 waits 1000 ms and then ragdolls again.
            ''' Phase 2 waits 500 ms and then restores the animation. _startTime3 is restamped on
            ''' entering each phase.
            ''' </summary>
            Friend Sub UpdateState2()
                If _phase > 0 Then
                    Dim CurrentTime As Date = Clock.GetNow(Clock.GetNowCall)
                    Dim Elapsed As TimeSpan = TimeMath.Subtract(CurrentTime, _startTime3, TimeMath.SubtractCall)

                    ' Any phase that has run longer than 3000 ms since its timestamp is reset to
                    ' 0.
                    If TimeSpanMath.TotalMilliseconds(Elapsed, TimeSpanMath.TotalMillisecondsCall) > 3000 Then
                        _phase = 0
                    ElseIf _phase = 1 Then
                        CurrentTime = Clock.GetNow(Clock.GetNowCall)
                        Elapsed = TimeMath.Subtract(CurrentTime, _startTime3, TimeMath.SubtractCall)
                        If TimeSpanMath.TotalMilliseconds(Elapsed, TimeSpanMath.TotalMillisecondsCall) > 1000 Then
                            _phase = 2
                            AnimationPlayer2.Stop(BoneLookup.Find(Target, BoneLookup.ResolveCall), AnimationPlayer2.StopCall)
                            ' Invokes a native function by hash on the target ped, between
                            ' stopping its animation and starting the second ragdoll.
                            NativeInvoker.Invoke(CType(&H8D8ACD8388CD99CEUL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(CType(Target, GTA.Ped), NativeArgs.FromPedCall)}, NativeInvoker.InvokeCall)
                            PedRagdoll.Start(CType(Target, GTA.Ped), 1000, 1000, Game.Animation.TRagdollType.Auto, True, True, False, PedRagdoll.StartCall)
                            EntityStateSetter.Apply(CType(Target, GTA.Entity), True, True, EntityStateSetter.ApplyCall)
                            _ragdollTriggered = True
                            ' Counts a completed knock-down; _ragdollTriggered records that one
                            ' happened.
                            _hitCount += 1
                            _startTime3 = Clock.GetNow(Clock.GetNowCall)
                        End If
                    ElseIf _phase = 2 Then
                        CurrentTime = Clock.GetNow(Clock.GetNowCall)
                        Elapsed = TimeMath.Subtract(CurrentTime, _startTime3, TimeMath.SubtractCall)
                        If TimeSpanMath.TotalMilliseconds(Elapsed, TimeSpanMath.TotalMillisecondsCall) > 500 Then
                            _phase = 0
                            EntityStateSetter.Apply(CType(Target, GTA.Entity), True, True, EntityStateSetter.ApplyCall)
                            ' Turning animation control off and then on again restarts it on the
                            ' target after the ragdoll.
                            AnimationControl.SetActive(Target, False, AnimationControl.SetActiveCall)
                            AnimationControl.SetActive(Target, True, AnimationControl.SetActiveCall)
                        End If
                    End If
                ElseIf EntityKeys.ReadInt(Target, EntityKeys.StateKey) < 0 Then
                    If _damage > 500 Then
                        ' Writes the rounded _damage to the target through the health binding,
                        ' then ragdolls it for 1000/1000 ms and starts phase 1.
                        HotkeyBinder.Bind(Target, CInt(MathUtil2.Round(_damage, MathUtil2.RoundCall)), HotkeyBinder.HealthOp)
                        PedRagdoll.Start(CType(Target, GTA.Ped), 1000, 1000, Game.Animation.TRagdollType.Auto, True, True, False, PedRagdoll.StartCall)
                        _phase = 1
                        _startTime3 = Clock.GetNow(Clock.GetNowCall)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Returns True only when ActionCheck fails and _damage is 500 or less. With _damage
            ''' above 500, e.g. 700, the health binding is written with 700 and the result is False.
            ''' When the check passes, the result is False with no side effect.
            ''' </summary>
            Friend Function TryRagdoll() As Boolean
                If Not ActionCheck.Check(Target, ActionCheck.CheckCall) Then
                    If _damage > 500 Then
                        HotkeyBinder.Bind(Target, CInt(MathUtil2.Round(_damage, MathUtil2.RoundCall)), HotkeyBinder.HealthOp)
                        Return False
                    End If

                    Return True
                End If

                Return False
            End Function

        End Class
    End Class
End Namespace
