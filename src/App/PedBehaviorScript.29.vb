' Keeps per-ped state for the script: a progress value, Distance3, that Tick raises according to
' the in-game hour and the target's height, and that ReduceProgress lowers. The Compute functions
' use that value as an exponent on configured rates. RegisterTarget stores a second entity. On
' each call, DetonateBlast checks that entity, and once it moves fast and touches something other
' than a ped or the owning target, it explodes, knocks nearby peds over, adds effects and decals,
' and clears the entity. All tuning values come from Config cast to PedSettings.
Imports System.Math
Imports GTA
Imports System.Windows.Forms
Imports System.Drawing
Imports GTA.Math
Imports Game.Animation
Imports NAudio.Wave
Imports NAudio.Wave.SampleProviders
Imports System.IO
Imports Microsoft.VisualBasic.Devices
Imports System.Runtime.InteropServices
Imports DirectShowLib
Imports System.Media

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

#Region "Klassen"

    Partial Friend Class PedContext

        ''' <summary>
        ''' The reduction is scaled by ScanStrength and floored at zero; nothing here caps the value
        ''' from above.
        ''' </summary>
        Friend Sub ReduceProgress(amount As Double)
            Distance3 -= amount * DirectCast(Config, PedSettings).ScanStrength
            If Distance3 < 0 Then
                Distance3 = 0
            End If
        End Sub

        Friend Sub Tick()
            Dim hour As Integer
            Dim rate As Double
            Dim divisor As Byte
            Dim altitudeFactor As Double

            ' Any of these three flag pairings forces progress to full before the early exit below
            ' can skip the rest.
            If (IsScanStarted AndAlso IsActive) OrElse (IsScanAborted AndAlso IsArmed2) OrElse (IsScanFailed AndAlso Not IsArmed2) Then
                Distance3 = 1
            End If

            ' Progress stops growing once finished with more than half progress, or when ready.
            If (IsFinished AndAlso Distance3 > 0.5) OrElse IsReady Then
                Return
            End If

            ' Shifting by 12 puts noon at 0, so the window below covers 05:00 through 20:00 (hour
            ' -7 to 8); outside it the rate stays at 0.0001.
            hour = World.CurrentDayTime.Hours - 12
            rate = 0.0001
            If hour > -8 AndAlso hour < 9 Then
                divisor = 9
                If hour < 0 Then
                    divisor = 8
                End If
                altitudeFactor = Min(5.0F, Max(0.0F, DirectCast(Target, Entity).Position.Z / 3000.0F))
                ' The time term peaks at noon (1) and falls toward the window's edges; for
                ' example, at 16:00 hour is 4 and divisor 9, giving 5/9 ≈ 0.556, and at Z 1500
                ' altitudeFactor is 0.5, so rate ≈ 0.00106.
                rate = (Abs(Abs(hour) - divisor) / divisor + altitudeFactor) * 0.001
            End If

            If Distance3 < 1 Then
                ' Growth starts 500 ms after StartTime; because the check comes before the add,
                ' one step can carry progress slightly past 1.
                If Now.Subtract(StartTime).TotalMilliseconds > 500 Then
                    Distance3 += rate * DirectCast(Config, PedSettings).ScanRange
                End If
            End If
        End Sub

        Friend Sub StampUpdate()
            LastUpdate = Now
        End Sub

        ''' <summary>
        ''' With progress as the exponent, the result equals HeatLevel at 0 and RollRate times
        ''' HeatLevel at 1; ComputeLift and ComputeDrag follow the same pattern.
        ''' </summary>
        Friend Function ComputeForce() As Double
            Return DirectCast(Config, PedSettings).RollRate ^ Distance3 * DirectCast(Config, PedSettings).HeatLevel
        End Function

        Friend Function ComputeLift() As Double
            Return DirectCast(Config, PedSettings).ClimbRate ^ Distance3 * DirectCast(Config, PedSettings).GlowIntensity
        End Function

        Friend Function ComputeDrag() As Double
            Return DirectCast(Config, PedSettings).GlideRate ^ Distance3
        End Function

        Friend Sub ApplyVelocity(speed As Double, Optional ignoreLimit As Boolean = False)
            ' For example, speed 2 with Mass 2 and Friction 3 gives Min(3, 4) = 3; ignoreLimit
            ' pushes the raw speed instead.
            Dim value As Double = Min(DirectCast(Config, PedSettings).Friction, speed ^ DirectCast(Config, PedSettings).Mass)
            If ignoreLimit Then
                value = speed
            End If
            EntityForcer.Push(DirectCast(Target, Entity), value)
        End Sub

        Friend Sub RegisterTarget(newTarget As Entity)
            Target2 = newTarget
            Intensity = 1
            Damage = 0.3
            ' Resets Intensity and Damage for the next blast and records a BlipRecord that pairs
            ' the new entity with the target ped.
            TrackedRecords.Add(New BlipRecord(newTarget, DirectCast(Target, Ped)))
        End Sub

        Friend Sub DetonateBlast()
            If Not Entity.Exists(DirectCast(Target2, Entity)) Then
                Return
            End If

            ' A slow entity is dropped without exploding, so detonation needs a speed of at least
            ' 20.
            If DirectCast(Target2, Entity).Velocity.Length() < 20 Then
                Target2 = Nothing
                Return
            End If

            ' Equal start and end points make this a radius-1 overlap test around the entity, with
            ' the entity itself excluded.
            Dim hit As RaycastResult = World.RaycastCapsule(DirectCast(Target2, Entity).Position, DirectCast(Target2, Entity).Position, 1.0F, IntersectOptions.Everything, DirectCast(Target2, Entity))

            ' Any non-entity hit counts, as does an entity hit that is neither a ped nor the
            ' owning target.
            Dim shouldExplode As Boolean = hit.DitHitAnything AndAlso (Not hit.DitHitEntity OrElse (Not PedQuery.IsPed(hit.HitEntity) AndAlso Not hit.HitEntity.Equals(DirectCast(Target, Entity))))
            If Not shouldExplode Then
                Return
            End If

            BlastFactory.Explode(DirectCast(Target2, Entity).Position, TExplosionType.Tanker, Damage, 0.35, False, True, DirectCast(Target, Entity))

            Dim nearbyPeds As Ped() = World.GetNearbyPeds(DirectCast(Target2, Entity).Position, 6.0F)
            For Each nearbyPed As Ped In nearbyPeds
                ' An exception for one ped is swallowed so the loop continues with the rest.
                Try
                    Dim affected As Boolean = Entity.Exists(nearbyPed) AndAlso Not nearbyPed.Equals(DirectCast(Target2, Entity)) AndAlso Not nearbyPed.Equals(DirectCast(Target, Entity))
                    If affected Then
                        PedRagdoll.Start(nearbyPed, 1000, 1000, TRagdollType.arms_windMill, True, True, False, PedRagdoll.StartSlot)
                        Dim direction As Vector3 = Vector3.Normalize(nearbyPed.Position + Vector3.WorldUp - DirectCast(Target2, Entity).Position)
                        nearbyPed.ApplyForce(direction * 15.0F)
                        AttachmentFactory.Create(nearbyPed, direction * 15.0F, 250, Bone.SKEL_ROOT, "")
                        PedDamage.Apply(Me, nearbyPed, 200, DirectCast(Target, Ped), True, -1)
                    End If
                Catch ex As Exception
                End Try
            Next

            If ModelLoader.EffectsLoaded() Then
                ' Both ends of the range are included, so 0 to 360 in steps of 45 starts nine
                ' effects.
                For angle As Double = 0 To 360 Step 45
                    ExplosionSpawner.StartEffect(DirectCast(EffectAnchor, Entity), "", "", VectorMath.ToEffectPosition(hit.HitCoords), New Vector3(90, CSng(angle), 0), 2 * Intensity, 1, ExplosionSpawner.StartEffectHandler)
                Next

                Dim groundPosition As Vector3 = VectorMath.GroundPosition(DirectCast(Target2, Entity).Position + Vector3.WorldUp * 0.5F)
                Dim scale As Double = 1
                ' Ground decals and effects are added only when the entity is less than 1.5 above
                ' the ground point found from half a unit above it.
                If DirectCast(Target2, Entity).Position.Z - groundPosition.Z < 1.5 Then
                    DecalEmitter.AddDecal(groundPosition, TDecalTypes.bang_concrete_bang, 2.5 * scale, 2.5 * scale, 20, 1, 0.1, 0.1, 0.1)
                    DecalEmitter.AddDecal(groundPosition, TDecalTypes.bang_concrete_bang2, 2.5 * scale, 2.5 * scale, 20, 1, 0.1, 0.1, 0.1)
                    ExplosionSpawner.StartEffect(DirectCast(EffectAnchor, Entity), "", "", VectorMath.ToEffectPosition(groundPosition + Vector3.WorldUp * 0.25F), New Vector3(0, 0, 0), 2, 1, ExplosionSpawner.StartEffectHandler)
                    ExplosionSpawner.StartEffect(DirectCast(EffectAnchor, Entity), "", "", VectorMath.ToEffectPosition(groundPosition + Vector3.WorldUp * 0.25F), New Vector3(0, 0, 0), 1 * Intensity, 1, ExplosionSpawner.StartEffectHandler)
                End If
            End If

            ' Clearing the entity here means each registration explodes at most once.
            Target2 = Nothing
        End Sub

        Public Sub ClearVictim()
            ' An existing Victim is cleared to Nothing; a missing one is replaced by CachedEntity.
            If Entity.Exists(DirectCast(Victim, Entity)) Then
                Victim = Nothing
            Else
                Victim = CachedEntity
            End If
        End Sub
    End Class

#End Region

End Class
End Namespace
