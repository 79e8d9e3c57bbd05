' Turns railgun holders near the player into glowing beam shooters, and can recruit hostile peds
' to join them. Each call first updates ScanResults and drops records that fail. It keeps the
' player in NearbyPeds while the HUD is shown and the railgun is equipped. Each railgun holder
' gets particles, lights and cooldown-gated beams through PedRecord. When ArchiveHandle is set,
' debug mode is on and the wanted level is high enough, it prunes ZoneMarkers and NearbyPeds and
' adds on-screen hostile peds up to PedLimit. Timing lives in the shared fields ZoneCheckTime,
' ZoneEnterTime, ZoneExitTime and LastPedScan.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Drawing
Imports System.Runtime.CompilerServices

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ManagePedGuards()
            ' The loop runs backwards so RemoveAt cannot shift entries not yet visited. A record
            ' whose Update throws is dropped from the list even if its own Remove also throws.
            For index As Integer = ScanResults.Count - 1 To 0 Step -1
                Try
                    ScanResults(index).Update()
                Catch ex As Exception
                    Try
                        ScanResults(index).Remove()
                    Catch removeEx As Exception
                    End Try
                    ScanResults.RemoveAt(index)
                End Try
            Next

            Dim playerArmed As Boolean = IsHudVisible AndAlso GTA.Game.Player.Character.Weapons.Current.Hash = WeaponHash.Railgun

            If playerArmed Then
                If Not ContainsHandle(NearbyPeds, GTA.Game.Player.Character.Handle) Then
                    NearbyPeds.Add(GTA.Game.Player.Character)
                End If
            Else
                If ContainsHandle(NearbyPeds, GTA.Game.Player.Character.Handle) Then
                    NearbyPeds.Remove(GTA.Game.Player.Character)
                End If

                ' Once the player stops counting as armed, the particles stored for the player are
                ' stopped and the stored handles are cleared, so the player's glow goes away.
                If CountIds(DamagedIds) > 0 Then
                    For Each particleHandle As Integer In DamagedIds
                        RemoveParticle(particleHandle)
                    Next
                    ClearIds(DamagedIds)
                End If
            End If

            Dim current As DateTime = Now
            Dim elapsed As TimeSpan = current.Subtract(ZoneCheckTime)
            ' All members share one 900 ms gate. If the last check was 1000 ms ago, fire is true
            ' and the clock resets. If it was 500 ms ago, no particles start this pass.
            Dim fire As Boolean = elapsed.TotalMilliseconds > 900
            If fire Then ZoneCheckTime = Now

            For Each member As Ped In NearbyPeds
                Try
                    If member.Exists() AndAlso member.IsAlive Then
                        If member.Weapons.Current.Hash = WeaponHash.Railgun Then
                            Dim isPlayer As Boolean = member = GTA.Game.Player.Character

                            If fire Then
                                ' Blood is cleared only while the player has no stored particle
                                ' handles, that is, on the first refresh after arming.
                                If isPlayer AndAlso CountIds(DamagedIds) = 0 Then
                                    member.ClearBloodDamage()
                                End If

                                Dim [handles] As New List(Of Integer)
                                StartBoneParticle(member, 6286, HashLookup.GetText(21144), HashLookup.GetText(12836), New Vector3(0.7F, -0.03F, 0.08F), New Vector3(0F, 180.0F, 0F), 0.0001, 2.0, 1000, member, -1.0, -1.0, True)
                                ' Each handle is read straight after its own StartBoneParticle
                                ' call, so the start and read order must stay paired.
                                [handles].Add(LastParticleHandle())
                                StartBoneParticle(member, 6286, HashLookup.GetText(21144), HashLookup.GetText(12836), New Vector3(0.68F, -0.1F, 0.08F), New Vector3(0F, 180.0F, 0F), 0.0001, 2.0, 1000, member, -1.0, -1.0, True)
                                [handles].Add(LastParticleHandle())

                                ' Only the player's pair is kept, and it replaces the previous
                                ' pair. NPC particle handles are not stored here.
                                If isPlayer Then
                                    DamagedIds.Clear()
                                    DamagedIds.AddRange([handles])
                                End If

                                For Each particleHandle As Integer In [handles]
                                    SetParticleColour(particleHandle, 50.0, 255.0, 50.0)
                                Next
                            End If

                            ' Unlike the particles, both lights are redrawn on every call, at one
                            ' hand point with two different range and intensity pairs.
                            World.DrawLightWithRange(member.GetBoneCoord(Bone.SKEL_R_Hand, New Vector3(0.7F, 0.02F, 0.08F)), Color.Lime, 0.5F, 100.0F)
                            World.DrawLightWithRange(member.GetBoneCoord(Bone.SKEL_R_Hand, New Vector3(0.7F, 0.02F, 0.08F)), Color.Lime, 1.0F, 5.0F)

                            If isPlayer Then
                                ' The clip is reset to 1 on each pass, so the player's railgun
                                ' never empties.
                                GTA.Game.Player.Character.Weapons.Current.AmmoInClip = 1
                            End If

                            ' The player waits 500 ms after ZoneExitTime. All NPCs share the
                            ' single ZoneEnterTime and a 1000 ms wait, so one NPC's beam at t=0
                            ' blocks another NPC that fires at t=800.
                            Dim canShoot As Boolean
                            If isPlayer Then
                                current = Now
                                canShoot = current.Subtract(ZoneExitTime).TotalMilliseconds > 500
                            Else
                                current = Now
                                canShoot = current.Subtract(ZoneEnterTime).TotalMilliseconds > 1000
                            End If

                            If canShoot Then
                                Dim impact As Vector3 = member.GetLastWeaponImpactPosition()
                                ' A zero vector means no impact. Otherwise the point moves 0.1
                                ' units toward the shooter: a shooter at the origin with an impact
                                ' at (10,0,0) gives (9.9,0,0).
                                If impact <> New Vector3() Then
                                    impact = impact + (member.Position - impact).Normalized * 0.1F

                                    If Not isPlayer Then
                                        ZoneEnterTime = Now
                                    Else
                                        ZoneExitTime = Now
                                    End If

                                    ' A fresh PedRecord is built for each beam and is not stored.
                                    ' isPlayer is passed on to ApplySweep.
                                    Dim beam As New PedRecord(member, False)
                                    beam.ApplySweep(impact, False, isPlayer)
                                End If
                            End If

                            ' An NPC that shoots gets its railgun ammo refilled and a new record
                            ' in ScanResults, which is updated at the top of later calls.
                            If Not isPlayer AndAlso member.IsShooting Then
                                member.Weapons.Give(WeaponHash.Railgun, 1000, True, True)
                                ScanResults.Add(New PedRecord(member, False))
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next

            If ArchiveHandle Is Nothing Then Return

            ' Maintenance and recruiting need debug mode and a wanted level of at least
            ' RetryLimit.
            If Not IsDebugMode OrElse GTA.Game.Player.WantedLevel < RetryLimit Then Return

            ' This block runs only when ScanCounter is a multiple of 500. ScanCounter is not
            ' changed in this method.
            If ScanCounter Mod 500 = 0 Then
                For index As Integer = CountMarkers(ZoneMarkers) - 1 To 0 Step -1
                    ' A marker is dropped when its ped is gone, is dead or no longer holds the
                    ' railgun. Its blip is removed first if it still exists.
                    If Not (CType(ZoneMarkers(index).PrimaryTarget, Entity).Exists() AndAlso ZoneMarkers(index).PrimaryTarget.IsAlive AndAlso ZoneMarkers(index).PrimaryTarget.Weapons.Current.Hash = WeaponHash.Railgun) Then
                        If CType(ZoneMarkers(index).SecondaryTarget, Blip).Exists() Then
                            ZoneMarkers(index).SecondaryTarget.Remove()
                        End If
                        RemoveMarkerAt(ZoneMarkers, index)
                    End If
                Next

                For index As Integer = NearbyPeds.Count - 1 To 0 Step -1
                    Try
                        If Not (NearbyPeds(index).Exists() AndAlso NearbyPeds(index).IsAlive AndAlso NearbyPeds(index).Weapons.Current.Hash = WeaponHash.Railgun) Then
                            ' The throw sends invalid peds into the same RemoveAt path as peds
                            ' whose checks fail by throwing.
                            Throw New Exception(HashLookup.GetText(21026))
                        End If
                    Catch ex As Exception
                        NearbyPeds.RemoveAt(index)
                    End Try
                Next

                current = Now
                elapsed = current.Subtract(LastPedScan)

                ' DamageCount serves as the rescan interval in seconds. While the list is full,
                ' LastPedScan keeps moving forward, so recruiting resumes only DamageCount seconds
                ' after the list last stood full.
                If elapsed.TotalSeconds >= DamageCount Then
                    If CountPeds(NearbyPeds) < PedLimit Then
                        For Each candidate As Ped In World.GetNearbyPeds(GameplayCamera.Position, 100.0F)
                            Try
                                ' A candidate must be a live, on-screen, armed non-player in
                                ' combat with the player that is not already tracked.
                                If candidate.Exists() AndAlso candidate.IsAlive AndAlso Not candidate.IsPlayer AndAlso candidate.IsInCombatAgainst(GTA.Game.Player.Character) AndAlso candidate.Weapons.Current.Hash <> WeaponHash.Unarmed AndAlso candidate.IsOnScreen AndAlso Not ContainsHandle(NearbyPeds, candidate.Handle) Then
                                    ' The limit is checked again because peds are added inside
                                    ' this loop. Reaching it here returns from the whole method.
                                    If CountPeds(NearbyPeds) < PedLimit Then
                                        NearbyPeds.Add(candidate)

                                        Dim marker As New Bootstrap()
                                        ZoneMarkers.Add(marker)
                                        marker.PrimaryTarget = candidate
                                        marker.SecondaryTarget = candidate.AddBlip()
                                        marker.SecondaryTarget.Sprite = CType(150, BlipSprite)
                                        marker.SecondaryTarget.Scale = 0.75F
                                        marker.SecondaryTarget.Color = BlipColor.Green

                                        ' Health is set from DistanceThreshold. All weapons are
                                        ' stripped before the railgun is given and equipped, so it
                                        ' becomes the current weapon that later passes check.
                                        candidate.Health = CInt(DistanceThreshold)
                                        candidate.Weapons.RemoveAll()
                                        candidate.Weapons.Give(WeaponHash.Railgun, 1000, True, True)

                                        ' Stamping the time when an add fills the list starts the
                                        ' wait before the next scan.
                                        If CountPeds(NearbyPeds) >= PedLimit Then
                                            LastPedScan = Now
                                        End If
                                    Else
                                        Return
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        Next
                    Else
                        LastPedScan = Now
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
