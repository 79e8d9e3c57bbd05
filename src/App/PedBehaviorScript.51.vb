' Applies an area hit around the current Target. The method ApplyEffect collects the source entity
' and nearby entities, then scales one shared force by a random roll and by config values. The
' choice of config value depends on whether LastAnchor is locked. Each ped is ragdolled, damaged
' and tasked, and each vehicle is damaged, pushed and sometimes disabled. Every resulting entity
' is then given an impulse and attachment data. GetCachedEntity exposes CachedEntity as an Entity.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Friend Sub ApplyEffect(source As Entity, direction As Vector3, force As Double, damage As Integer, Optional radius As Double = 2, Optional bonus As Double = 0, Optional scale As Double = 1)
                Dim targets As New List(Of Entity)
                ' Default anchor offset, made of the up vector times 50 plus the forward vector.
                ' The locked branch replaces it with half-up plus half-forward.
                Dim baseOffset As Vector3 = VectorOps.Add(FloatMath.Scale(VectorFactory.Get(VectorFactory.UpSource), 50.0F, FloatMath.ScaleOp), VectorFactory.Get(VectorFactory.ForwardSource), VectorOps.AddOp)
                ' Shake strength follows the shared _intensity field.
                CameraShake.Shake(2, 0.065 * _intensity, CameraShake.ShakeOp)
                ' The source enters first, and only if it exists. The candidate filter below skips
                ' it, so it is never listed twice.
                If EntityChecker.Test(source, EntityChecker.ExistsCheck) Then
                    targets.Add(source)
                End If
                ' Bonus is reset to zero here, so the caller's value never reaches either
                ' MathUtil.Scale call.
                bonus = 0
                ' Force is rolled once per call and shared by every target. For example, force 10
                ' with a roll of 0.8 gives 8.
                force *= Chance.Roll(Me, Chance.ForceRoll)

                ' A locked anchor uses the shorter wait and HoldTime. Otherwise force gets an
                ' extra 1.5, so 8 becomes 12, and is then scaled by RecoveryTime.
                If LastAnchor IsNot Nothing AndAlso CType(LastAnchor, StateBase).IsLocked Then
                    FrameDelay.Wait(Me, 0.001, FrameDelay.WaitOp)
                    force *= MathUtil.Scale(CType(Config, PedSettings).HoldTime, bonus, MathUtil.ScaleOp)
                    baseOffset = VectorOps.Add(FloatMath.Scale(VectorFactory.Get(VectorFactory.UpSource), 0.5F, FloatMath.ScaleOp), FloatMath.Scale(VectorFactory.Get(VectorFactory.ForwardSource), 0.5F, FloatMath.ScaleOp), VectorOps.AddOp)
                Else
                    FrameDelay.Wait(Me, 0.002, FrameDelay.WaitOp)
                    force *= 1.5
                    force *= MathUtil.Scale(CType(Config, PedSettings).RecoveryTime, bonus, MathUtil.ScaleOp)
                End If

                ' The search is centred on Target's position shifted by direction. Radius is
                ' narrowed to Single.
                Dim nearby = NearbyPedFinder.Find(VectorOps.Add(PositionReader.GetPosition(Target, PositionReader.PositionOp), direction, VectorOps.AddOp), CSng(radius), NearbyPedFinder.FindOp)
                For i = 0 To nearby.Length - 1
                    Dim candidate = nearby(i)
                    Try
                        ' Target and source are excluded, so neither is added twice. An exception
                        ' on one candidate skips only that candidate.
                        If EntityChecker.Test(candidate, EntityChecker.ExistsCheck) AndAlso Not EntityFilter.IsExcluded(Me, candidate, EntityFilter.ExcludedOp) AndAlso Not EntityComparer.Same(candidate, CType(Target, Entity), EntityComparer.SameOp) AndAlso Not EntityComparer.Same(candidate, source, EntityComparer.SameOp) Then
                            targets.Add(candidate)
                        End If
                    Catch ex As Exception
                    End Try
                Next

                Dim anchorOffset As Vector3 = Nothing
                For Each item In targets
                    ' A failure on one item abandons the rest of that item's processing, but the
                    ' loop moves on to the next item.
                    Try
                        ' Reset for each item, because the ped branch clears it.
                        anchorOffset = baseOffset
                        ' Base strength for the attachment. Cars and helicopters raise it to 800.
                        Dim strength As Short = 300
                        ' Starts with the item itself. Bicycles, bikes and quads also add their
                        ' occupants, so riders are thrown with the vehicle.
                        Dim thrown As New List(Of Entity)
                        thrown.Add(item)

                        If EntityChecker.Test(item, EntityChecker.PedCheck) Then
                            ' Peds carry no anchor offset into Drawer.Draw.
                            anchorOffset = Nothing
                            PedRagdoll.Apply(CType(item, Ped), 1000, 1000, CType(-666, Global.Game.Animation.TRagdollType), True, True, False, PedRagdoll.ApplyOp)
                            ' The source takes full damage and others take half, rounded. For
                            ' example, damage 30 gives 15.
                            If EntityComparer.Same(item, source, EntityComparer.SameOp) Then
                                PedDamage.Apply(Me, CType(item, Ped), damage, Nothing, True, -1, PedDamage.ApplyOp)
                            Else
                                PedDamage.Apply(Me, CType(item, Ped), CInt(MathUtil2.Round(damage * 0.5, MathUtil2.RoundOp)), Nothing, True, -1, PedDamage.ApplyOp)
                            End If
                            PedTasks2.Run(CType(item, Ped), PedTasks2.FallTask)
                            EffectSpawner2.Spawn(item, 24817, TextTable.GetText(54590, TextTable.Source), TextTable.GetText(20754, TextTable.Source), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1, 1, EffectSpawner2.SpawnOp)
                            EffectSpawner2.Spawn(item, 24817, TextTable.GetText(54614, TextTable.Source), TextTable.GetText(20754, TextTable.Source), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 1, 1, EffectSpawner2.SpawnOp)
                            ' A busy ped gets a status effect instead of the writhe task.
                            If Not ActionCheck.IsBusy(item, ActionCheck.BusyOp) Then
                                PedTasks2.Run(CType(item, Ped), PedTasks2.WritheTask)
                            Else
                                PedStatusEffect.Apply(CType(item, Ped), TextTable.GetText(54656, TextTable.Source), 1, 1, PedStatusEffect.ApplyOp)
                            End If
                        ElseIf EntityChecker.Test(item, EntityChecker.VehicleCheck) Then
                            ' Vehicle damage is applied at Target's position, not at the vehicle's
                            ' own position.
                            VehicleDamage.Apply(CType(item, Vehicle), PositionReader.GetPosition(Target, PositionReader.PositionOp), 200, 200, 0, 1, 0.2, VehicleDamage.ApplyOp)
                            PedMovement.Push(item, 350, 350, 0, PedMovement.PushOp)
                            If ModelFilter.Matches(ModelLoader2.GetModel(item, ModelLoader2.ModelOp), ModelFilter.BicycleKind) OrElse ModelFilter.Matches(ModelLoader2.GetModel(item, ModelLoader2.ModelOp), ModelFilter.BikeKind) OrElse ModelFilter.Matches(ModelLoader2.GetModel(item, ModelLoader2.ModelOp), ModelFilter.QuadKind) Then
                                thrown.AddRange(VehicleOccupants.GetOccupants(CType(item, Vehicle), Nothing, CType(0, GTA.Native.WeaponHash), True, VehicleOccupants.OccupantsOp))
                            ElseIf ModelFilter.Matches(ModelLoader2.GetModel(item, ModelLoader2.ModelOp), ModelFilter.CarKind) OrElse ModelFilter.Matches(ModelLoader2.GetModel(item, ModelLoader2.ModelOp), ModelFilter.HeliKind) Then
                                ' Cars and helicopters have the engine stopped, the alarm cleared
                                ' and three health values set negative.
                                VehicleControl.SetEngine(CType(item, Vehicle), False, True, VehicleControl.EngineOp)
                                AlertSystem.SetAlarm(CType(item, Vehicle), False, AlertSystem.AlarmOp)
                                CameraControl.SetHealth(CType(item, Vehicle), -100.0F, CameraControl.EngineHealthOp)
                                CameraControl.SetHealth(CType(item, Vehicle), -100.0F, CameraControl.TankHealthOp)
                                HotkeyBinder.SetHealth(CType(item, Vehicle), -100, HotkeyBinder.HealthOp)
                                strength = 800
                            End If
                        End If

                        ' Each thrown entity starts from the shared force and gets a
                        ' type-dependent config multiplier.
                        For Each occupant In thrown
                            TargetHighlighter.Mark(Me, occupant, PositionReader.GetPosition(occupant, PositionReader.PositionOp), True, TargetHighlighter.MarkOp)
                            Dim push As Double = force
                            If EntityChecker.Test(occupant, EntityChecker.PedCheck) Then
                                ' Peds whose EntityKeys value exceeds 300 use SprintMultiplier,
                                ' other peds use StunTime, and non-peds use EvadeDistance.
                                If EntityKeys.GetValue(occupant, EntityKeys.ValueOp) > 300 Then
                                    push *= CType(Config, PedSettings).SprintMultiplier
                                Else
                                    push *= CType(Config, PedSettings).StunTime
                                End If
                            Else
                                push *= CType(Config, PedSettings).EvadeDistance
                            End If
                            Drawer.Draw(occupant, FloatMath.Scale(direction, 5.0F, FloatMath.ScaleOp), anchorOffset, Drawer.DrawOp)
                            ' The impulse is direction times push times a second roll, made per
                            ' occupant. Two riders of one bike can therefore fly differently.
                            Dim impulse As Vector3 = FloatMath.Scale(FloatMath.Scale(direction, CSng(push), FloatMath.ScaleOp), CSng(Chance.Roll(Me, Chance.SpreadRoll)), FloatMath.ScaleOp)
                            ' Strength is scaled by the measure of item, not of occupant, so
                            ' riders share their vehicle's value. For example, 800 times scale 1
                            ' times a measure of 0.5 gives 400.
                            Dim attachment As Global.Game.Animation.AttachmentData = AttachmentFactory.Create(occupant, impulse, CInt(MathUtil2.Round(strength * scale * ActivityProbe.Measure(Me, item, ActivityProbe.MeasureOp), MathUtil2.RoundOp)), Bone.SKEL_ROOT, "", AttachmentFactory.CreateOp)
                            ' The flag is set when the impulse length exceeds the AttackCount
                            ' setting.
                            attachment.IsOverThreshold = VectorDistance2.Length(impulse, VectorDistance2.LengthOp) > CType(Config, PedSettings).AttackCount
                            attachment.Charge = CType(Config, PedSettings).ChargeTime
                            attachment.Combo = CType(Config, PedSettings).ComboIndex
                            attachment = Nothing
                        Next
                    Catch ex As Exception
                    End Try
                Next
            End Sub

            ''' <summary>
            ''' Returns CachedEntity cast to Entity.
            ''' </summary>
            Friend Function GetCachedEntity() As Entity
                Return CType(CachedEntity, Entity)
            End Function
        End Class
    End Class
End Namespace
