' Holds PedContext helpers that act on a shared Target entity, the PedSettings held in Config, and
' the IsActive, IsToggled, IgnoredEntities and TrackedEntities state. The query helpers test how
' close another entity is to Target, whether Target is still usable, and whether Target may be
' handed out. SetVisionMode flips IsToggled first and then picks its blip text from the new state.
' It then clears both entity lists and switches off the night-vision and see-through natives.
' ScanNearbyEntities refills TrackedEntities, which SetVisionMode empties.
Imports GTA
Imports GTA.Native
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            ''' <summary>
            ''' Returns False when other does not exist. Touching Target counts as near whatever the
            ''' distance. Otherwise the distance must be strictly below maxDistance, so with the
            ''' default 2.0 a gap of 1.9 gives True and exactly 2.0 gives False.
            ''' </summary>
            Friend Function IsNearTarget(other As Entity, Optional maxDistance As Double = 2.0) As Boolean
                If Not EntityChecks.Exists(other, EntityChecks.ExistsFn) Then
                    Return False
                End If
                ' Checking for contact before measuring lets touching entities pass even when
                ' their centre points are farther apart than maxDistance.
                If EntityFilter.IsTouching(Target, other, EntityFilter.IsTouchingFn) Then
                    Return True
                End If
                Dim position As Vector3 = EntityPosition.GetPosition(Target, EntityPosition.GetPositionFn)
                Return VectorDistance.Distance(position, EntityPosition.GetPosition(other, EntityPosition.GetPositionFn), VectorDistance.DistanceFn) < maxDistance
            End Function

            ''' <summary>
            ''' Either test is enough: the resolved Target exists, or ActionCheck accepts Target.
            ''' Target is judged valid only when both fail to hold is not the case.
            ''' </summary>
            Friend Function IsTargetValid() As Boolean
                Return EntityChecks.Exists(EntityLookup.Resolve(Target, EntityLookup.ResolveFn), EntityChecks.ExistsFn) OrElse ActionCheck.Check(Target, ActionCheck.CheckFn)
            End Function

            Friend Function GetTargetEntity() As Entity
                ' Target is withheld only while the shared mission flag and this context's
                ' IsActive are both True. Otherwise Target is returned cast to Entity.
                Dim hidden As Boolean = PedBehaviorScript.IsMissionActive AndAlso IsActive
                If hidden Then
                    Return Nothing
                End If
                Return CType(Target, Entity)
            End Function

            Friend Sub ApplyVisionModeEffects()
                ' Each listed mode shows one screen effect with its own text and numeric argument.
                ' A mode with no Case, such as normal, shows nothing.
                Select Case CType(Config, PedSettings).VisionMode
                    Case TVisionMode.Vision1
                        ScreenEffects.Show(HashLookup.GetText(53922, HashLookup.GetTextFn), 0.83, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision2
                        ScreenEffects.Show(HashLookup.GetText(53948, HashLookup.GetTextFn), 1.1, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision3
                        ScreenEffects.Show(HashLookup.GetText(53980, HashLookup.GetTextFn), 0.94, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision4
                        ScreenEffects.Show(HashLookup.GetText(54004, HashLookup.GetTextFn), 1.0, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision5
                        ScreenEffects.Show(HashLookup.GetText(54028, HashLookup.GetTextFn), 1.0, ScreenEffects.ShowFn)
                    Case TVisionMode.default_mode
                        ScreenEffects.Show(HashLookup.GetText(54062, HashLookup.GetTextFn), 0.93, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision7
                        ScreenEffects.Show(HashLookup.GetText(54098, HashLookup.GetTextFn), 1.0, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision8
                        ScreenEffects.Show(HashLookup.GetText(54132, HashLookup.GetTextFn), 1.0, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision9
                        ScreenEffects.Show(HashLookup.GetText(54174, HashLookup.GetTextFn), 1.0, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision10
                        ScreenEffects.Show(HashLookup.GetText(54200, HashLookup.GetTextFn), 1.0, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision11
                        ScreenEffects.Show(HashLookup.GetText(54248, HashLookup.GetTextFn), 1.0, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision12
                        ScreenEffects.Show(HashLookup.GetText(54294, HashLookup.GetTextFn), 1.0, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision13
                        ScreenEffects.Show(HashLookup.GetText(54320, HashLookup.GetTextFn), 1.0, ScreenEffects.ShowFn)
                    Case TVisionMode.Vision14
                        ScreenEffects.Show(HashLookup.GetText(54346, HashLookup.GetTextFn), 1.0, ScreenEffects.ShowFn)
                End Select
            End Sub

            Public Sub SetVisionMode(Optional mode As TVisionMode = TVisionMode.normal)
                ' Does nothing while the context is inactive, so IsToggled stays as it was.
                If Not IsActive Then
                    Return
                End If

                IsToggled = Not IsToggled

                ' normal is the default argument and never overwrites the stored mode. A call with
                ' no argument therefore only flips IsToggled.
                If mode <> TVisionMode.normal Then
                    CType(Config, PedSettings).VisionMode = mode
                End If

                ' Each unmark has its own Try, so an entity that throws is skipped and the rest
                ' are still unmarked. Exceptions are discarded.
                For Each ignored As Entity In IgnoredEntities
                    Try
                        If EntityChecks.Exists(ignored, EntityChecks.ExistsFn) Then
                            EntityMarker.Unmark(ignored, EntityMarker.UnmarkFn)
                        End If
                    Catch ex As Exception
                    End Try
                Next

                ' IsToggled was flipped above, so this branch follows the new state. False picks
                ' the first text and True the second. Both blips attach to Target with the same
                ' numeric settings.
                If Not IsToggled Then
                    BlipApi.Attach(BlipFactory.Create(HashBuilder.Build(HashBuilder.BuildFn), HashLookup.GetText(54372, HashLookup.GetTextFn), BlipFactory.CreateFn), CType(Target, Entity), False, 1.0, 150.0, False, False, 0.0, BlipApi.AttachFn)
                Else
                    BlipApi.Attach(BlipFactory.Create(HashBuilder.Build(HashBuilder.BuildFn), HashLookup.GetText(54420, HashLookup.GetTextFn), BlipFactory.CreateFn), CType(Target, Entity), False, 1.0, 150.0, False, False, 0.0, BlipApi.AttachFn)
                End If

                HelpMessages.Show(HashLookup.GetText(54472, HashLookup.GetTextFn), 300, False, HelpMessages.ShowFn)
                ' Runs after the unmark loop, so each ignored entity is unmarked before the list
                ' is emptied.
                ClearEntities(IgnoredEntities)
                ' Night vision and see-through are both switched off in either toggle direction.
                NativeInvoker.Invoke(Hash.SET_NIGHTVISION, New InputArgument() {AttachFlags.ToArgument(False, AttachFlags.ToArgumentFn)}, NativeInvoker.InvokeFn)
                NativeInvoker.Invoke(Hash.SET_SEETHROUGH, New InputArgument() {AttachFlags.ToArgument(False, AttachFlags.ToArgumentFn)}, NativeInvoker.InvokeFn)
                ScriptHelpers.Reset(ScriptHelpers.ResetFn)
                ClearEntities(TrackedEntities)

                If IsActive Then
                    HelpMessenger.Notify(HashLookup.GetText(54518, HashLookup.GetTextFn), HelpMessenger.NotifyFn)
                End If

                ' The prompt is shown only when this call has just turned the toggle on.
                If IsToggled Then
                    PromptApi.Show(Me, PromptApi.ShowFn)
                End If
            End Sub

            ''' <summary>
            ''' Rebuilds TrackedEntities from scratch with peds within 150, vehicles within 100 and
            ''' props within 50 of Target's position. Each For Each reads Target's position once for
            ''' its own search.
            ''' </summary>
            Friend Sub ScanNearbyEntities()
                TrackedEntities.Clear()

                For Each nearbyPed As Entity In NearbyPedFinder.GetPeds(EntityPosition.GetPosition(Target, EntityPosition.GetPositionFn), 150.0F, NearbyPedFinder.GetPedsFn)
                    Try
                        ' Target is left out by comparing keys, and only in the ped search.
                        ' Vehicles and props are added whenever they exist.
                        If EntityChecks.Exists(nearbyPed, EntityChecks.ExistsFn) AndAlso Not (EntityKeys.GetKey(nearbyPed, EntityKeys.GetKeyFn) = EntityKeys.GetKey(Target, EntityKeys.GetKeyFn)) Then
                            ' A failure on one entity skips only that entity, and duplicates are
                            ' not checked.
                            TrackedEntities.Add(nearbyPed)
                        End If
                    Catch ex As Exception
                    End Try
                Next

                For Each nearbyVehicle As Entity In VehicleSearch.GetVehicles(EntityPosition.GetPosition(Target, EntityPosition.GetPositionFn), 100.0F, VehicleSearch.GetVehiclesFn)
                    Try
                        If EntityChecks.Exists(nearbyVehicle, EntityChecks.ExistsFn) Then
                            TrackedEntities.Add(nearbyVehicle)
                        End If
                    Catch ex As Exception
                    End Try
                Next

                For Each nearbyProp As Entity In PropSearch.GetProps(EntityPosition.GetPosition(Target, EntityPosition.GetPositionFn), 50.0F, PropSearch.GetPropsFn)
                    Try
                        If EntityChecks.Exists(nearbyProp, EntityChecks.ExistsFn) Then
                            TrackedEntities.Add(nearbyProp)
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End Sub

        End Class

    End Class
End Namespace
