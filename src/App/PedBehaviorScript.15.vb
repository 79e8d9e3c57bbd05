' Draws an aim cursor and target markers, and periodically picks the entity the player is aiming
' at. HandleGroundPunch raycasts from the gameplay camera, records the aim hit point and, while
' the character is busy, searches toward OriginPoint for a target that it stores in CachedEntity.
' DrawTargetMarkers recomputes OriginPoint ahead of the camera, eases the on-screen cursor toward
' it, and marks CachedEntity plus the first targets of queued assignments. The two methods feed
' each other through OriginPoint and CachedEntity, so a target found by one call appears as a
' marker only on a later draw.
Imports System.Drawing
Imports System.IO
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        ''' <summary>
        ''' Switches markers of targets that are not friendly to yellow and stops airborne state
        ''' from widening the search radius.
        ''' </summary>
        Private TeamMode As Boolean

        Friend Sub DrawTargetMarkers()
            Dim rightVector As Vector3
            Dim forwardVector As Vector3
            Dim screenTarget As Vector2
            Dim markerSize As Vector2
            Dim targets As List(Of Entity)
            Dim markerIndex As Integer
            Dim overlayTarget As Color
            Dim noTarget As Boolean
            Dim aimPoint As Vector3
            Dim markerScale As Double
            Dim markerPosition As Vector3
            Dim markerColor As Color
            Dim distanceScale As Double

            ' Each early exit here happens before OriginPoint is updated, so HandleGroundPunch
            ' keeps using the last stored point while any of these conditions holds.
            If CType(CType(ArchiveHandle, PedContext).Handle, Game.Animation.AttackProfile).IsPaused Then
                Exit Sub
            End If

            If RandomChance.Invoke(200, RandomChance.OneIn) Then
                Exit Sub
            End If

            ' Markers are drawn only while the player character is unarmed.
            If Not (GTA.Game.Player.Character.Weapons.Current.Hash = GTA.Native.WeaponHash.Unarmed) Then
                Exit Sub
            End If

            If CType(ArchiveHandle, PedContext).CurrentAction.IsRunning Then
                Exit Sub
            End If

            ' Side vector turned 90 degrees from the camera heading, used to shift the aim point
            ' sideways by OverlayAlpha.
            rightVector = GeometryHelper.HeadingToDirection(DirectionMath.DirectionToHeading(CameraHelper.GetDirection(False, False)) - 90.0)
            forwardVector = CameraHelper.GetDirection(False, False)
            ' With OverlayAlpha and BorderWidth both zero, the aim point lies exactly 100 units
            ' along the camera direction.
            aimPoint = GameplayCamera.Position + forwardVector * 100.0F + rightVector * 2.0F * CSng(OverlayAlpha) + Vector3.WorldUp * 5.0F * CSng(BorderWidth)
            noTarget = True
            OriginPoint = aimPoint

            ' ScreenScaleY grows by 0.085 while a cached target exists and shrinks by 0.025
            ' otherwise; the step can overshoot, for example from 0.95 to 1.035.
            If Entity.Exists(CType(CType(ArchiveHandle, PedContext).CachedEntity, Entity)) Then
                If ScreenScaleY < 1.0 Then
                    ScreenScaleY += 0.085
                End If

                noTarget = False
            Else
                If ScreenScaleY > 0.1 Then
                    ScreenScaleY -= 0.025
                End If
            End If

            ' A zero cursor is treated as unset and starts at the screen centre.
            If CursorPosition = Vector2.Zero Then
                CursorPosition = New Vector2(0.5F, 0.5F)
            End If

            screenTarget = ScreenHelper.WorldToScreen(aimPoint)
            ' Closes 70% of the remaining gap each frame, for example moving from 0.5 toward 0.6
            ' lands at 0.57.
            CursorPosition = CursorPosition + (screenTarget - CursorPosition) * 0.7F

            ' At the usual aim distance of 100, 1 - 100/25 = -3 is clamped to 0.25, giving a
            ' marker size of about 0.0245.
            markerScale = System.Math.Max(0.25, System.Math.Min(1.0F, 1.0F - aimPoint.DistanceTo(GameplayCamera.Position) / 25.0F))
            markerSize = New Vector2(0.0979F, 0.0979F) * CSng(markerScale)

            If IsOverlayVisible Then
                overlayTarget = Color.FromArgb(150, 255, 255, 255)

                If Not noTarget Then
                    overlayTarget = Color.FromArgb(255, ColorFactory.GetMarkerColor())
                End If

                ' When the marker colour changes, this frame starts from the previous BorderColor
                ' before the new colour is stored.
                If BorderColor <> ColorFactory.GetMarkerColor() Then
                    overlayTarget = BorderColor
                    BorderColor = ColorFactory.GetMarkerColor()
                End If

                ColorHelper.LerpColor(overlayTarget, OverlayColor, 0.05)

                SpriteHelper.DrawSprite(Path.Combine(HashBuilder.GetFolder(), ""), CursorPosition + ScreenPosition * 0.5F, markerSize * 0.8F, ScreenScaleX, OverlayColor, 100, 0, 0, 1.0, New Vector2())
            End If

            targets = New List(Of Entity)
            markerIndex = 0

            With CType(ArchiveHandle, PedContext)
                ' Duplicates are not removed, so an entity that is both an assignment target and
                ' CachedEntity gets two markers.
                For Each entry As PedContext.ActionQueueEntry In .Assignments
                    If Entity.Exists(CType(entry.FirstTarget, Entity)) Then
                        targets.Add(CType(entry.FirstTarget, Entity))
                    End If
                Next

                If Entity.Exists(CType(.CachedEntity, Entity)) Then
                    targets.Add(CType(.CachedEntity, Entity))
                End If
            End With

            For Each target As Entity In targets
                ' Any exception is swallowed per target, so one failing entity does not stop the
                ' remaining markers from drawing.
                Try
                    If Entity.Exists(target) Then
                        ' Non-ped entities are marked half a unit above their origin, while peds
                        ' use their head bone.
                        markerPosition = target.Position + Vector3.WorldUp * 0.5F

                        If EntityChecker.IsPed(target) Then
                            markerPosition = CType(target, Ped).GetBoneCoord(Bone.IK_Head)
                        End If

                        ' Shrinks with distance from the player, for example 10 units gives 1 -
                        ' 10/50 = 0.8, and anything beyond 35 units stays at the 0.3 floor.
                        distanceScale = System.Math.Max(0.3, System.Math.Min(1.0F, 1.0F - target.Position.DistanceTo(GTA.Game.Player.Character.Position) / 50.0F))
                        markerColor = Color.FromArgb(200, 255, 0, 0)

                        ' Red is the default colour; yellow is used only in team mode for targets
                        ' that are not friendly.
                        If TeamMode AndAlso Not CType(ArchiveHandle, PedContext).IsFriendly(target) Then
                            markerColor = Color.FromArgb(200, 255, 200, 0)
                        End If

                        SpriteHelper.DrawSprite(Path.Combine(HashBuilder.GetFolder(), ""), ScreenHelper.WorldToScreen(markerPosition) + ScreenPosition * 0.5F, markerSize * CSng(distanceScale) * 2.0F, 0.0, markerColor, 100, CShort(markerIndex), 0, 1.0, New Vector2())

                        ' The index passed to DrawSprite counts only markers that were actually
                        ' drawn.
                        markerIndex += 1
                    End If
                Catch ex As Exception
                End Try
            Next
        End Sub

        Friend Sub HandleGroundPunch()
            Dim currentTime As DateTime
            Dim elapsed As TimeSpan
            Dim hitResult As RaycastResult
            Dim ignoredHandles As List(Of Integer)
            Dim searchRadius As Double
            Dim aimDirection As Vector3
            Dim foundTarget As Entity
            Dim targetVehicle As Vehicle

            ' The scan runs on every call, before the 100 ms throttle below.
            PedScanner.Scan(GTA.Game.Player.Character, 100.0, True, False, 100, -1.0, True)

            currentTime = DateTime.Now
            elapsed = currentTime.Subtract(OverlayTime)

            ' Work beyond this point runs at most once per 100 ms, measured against OverlayTime.
            If Not (elapsed.TotalMilliseconds > 100.0) Then
                Exit Sub
            End If

            OverlayTime = DateTime.Now

            ' Casts 550 units along the camera direction, ignoring the player character.
            hitResult = World.Raycast(GameplayCamera.Position, GameplayCamera.Position + GameplayCamera.Direction * 550.0F, IntersectOptions.Everything, GTA.Game.Player.Character)

            With CType(ArchiveHandle, PedContext)
                .HasAimHit = False

                ' A hit on the player's own character is rejected; in that case the base position
                ' falls back to 20 units ahead of the player along the camera direction.
                If hitResult.DitHitAnything AndAlso (Not hitResult.DitHitEntity OrElse Not hitResult.HitEntity.Equals(GTA.Game.Player.Character)) Then
                    .BasePosition2 = hitResult.HitCoords
                    .HasAimHit = True
                Else
                    .BasePosition2 = GTA.Game.Player.Character.Position + GameplayCamera.Direction * 20.0F
                End If

                ' A new target is searched for only while the character is busy or acting;
                ' otherwise CachedEntity keeps its previous value.
                If Not .IsIdle OrElse .IsAttacking OrElse .IsGrabbing OrElse .IsThrowing Then
                    ignoredHandles = New List(Of Integer)

                    ' Builds the list of handles the search must skip: body-hit hosts, the held
                    ' ped, and the grab target together with its vehicle or occupants.
                    For Each part As Menu.ScriptHost.Incidents.PedEffects.BodyHit In CType(CachedModelRef, Menu.ScriptHost.Incidents.PedEffects).Hits
                        If Entity.Exists(CType(part.Host, Entity)) Then
                            ignoredHandles.Add(CType(part.Host, Entity).Handle)
                        End If
                    Next

                    If CType(.MapKey, PedContext.AimTask).IsHolding AndAlso Entity.Exists(CType(CType(CType(.MapKey, PedContext.AimTask).HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Host, Entity)) Then
                        ignoredHandles.Add(CType(CType(CType(.MapKey, PedContext.AimTask).HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit).Host, Entity).Handle)
                    End If

                    If Not CType(.Data, Grabbing.GrabController).IsIdle Then
                        ignoredHandles.Add(CType(CType(.Data, Grabbing.GrabController).Target, Entity).Handle)

                        If EntityChecker.IsPed(CType(CType(.Data, Grabbing.GrabController).Target, Entity)) Then
                            targetVehicle = CType(CType(.Data, Grabbing.GrabController).Target, Ped).CurrentVehicle

                            If Entity.Exists(targetVehicle) Then
                                ignoredHandles.Add(targetVehicle.Handle)
                            End If
                        ElseIf EntityChecker.IsVehicle(CType(CType(.Data, Grabbing.GrabController).Target, Entity)) Then
                            For Each occupant As Ped In VehicleHelper.GetOccupants(CType(CType(.Data, Grabbing.GrabController).Target, Vehicle))
                                ignoredHandles.Add(occupant.Handle)
                            Next
                        End If
                    End If

                    searchRadius = 2.0

                    ' The radius widens from 2 to 3 when airborne outside team mode, or when the
                    ' ground punch special attack is enabled.
                    If (.IsAirborne AndAlso Not TeamMode) OrElse (.IsEnabled AndAlso .SpecialAttack = TSpecialAttack.groundPunch) Then
                        searchRadius = 3.0
                    End If

                    ' OriginPoint comes from DrawTargetMarkers, so the search direction follows
                    ' the drawn aim point rather than the raw camera direction.
                    aimDirection = Vector3.Normalize(OriginPoint - GameplayCamera.Position)

                    foundTarget = TargetHelper.FindTarget(Nothing, searchRadius, True, True, True, ignoredHandles, True, GameplayCamera.Position, aimDirection, False, True, True, 200.0, False, Bone.SKEL_ROOT, True)

                    ' An existing Victim always overrides the entity found by the search.
                    If Entity.Exists(CType(.Victim, Entity)) Then
                        foundTarget = CType(.Victim, Entity)
                    End If

                    .CachedEntity = foundTarget
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns the unit direction from the camera to OriginPoint, the same vector
        ''' HandleGroundPunch searches along, not a position.
        ''' </summary>
        Friend Shared Function ComputeGroundPoint() As Vector3
            Return Vector3.Normalize(OriginPoint - GameplayCamera.Position)
        End Function
    End Class
End Namespace
