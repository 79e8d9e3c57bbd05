' Decides whether a target entity is visible from the context ped, and detects when that ped has
' stopped moving. IsTargetVisible filters by existence, a five-second cooldown, occlusion,
' distance and speed, then uses two raycasts. ResolveTarget supplies the vehicle's velocity when
' the target is driving. UpdateTracking samples the context ped's position every half second into
' _forward and calls MarkStuck and PushEntity after it stays put.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class AttackState

            ''' <summary>
            ''' True while fewer than 5000 ms have passed since _lastHitTime; for example, 4.2 s
            ''' after it gives True and 5.0 s after it gives False.
            ''' </summary>
            Friend Function IsWithinCooldown() As Boolean
                Dim current As DateTime = DateTime.Now
                Dim elapsed As TimeSpan = current.Subtract(_lastHitTime)
                Return elapsed.TotalMilliseconds < 5000.0
            End Function

            Friend Function IsTargetVisible(ByVal target As Entity) As Boolean
                Dim missing As Boolean = Not Entity.Exists(target)
                If missing Then Return False

                Dim coolingDown As Boolean = IsWithinCooldown()
                If coolingDown Then Return False

                Dim canCheck As Boolean
                Dim targetVector As Vector3
                ' The remaining checks run only when IsOccluded reports false; the target must
                ' then be under 30 units from the context ped and slower than 8 units per second.
                If IsOccluded(target, 1.0, IntersectOptions.Everything, 0.5, False) Then
                    canCheck = False
                Else
                    targetVector = target.Position
                    If targetVector.DistanceTo(DirectCast(Context, PedContext).Target.Position) >= 30.0F Then
                        canCheck = False
                    Else
                        ' Speed comes from ResolveTarget, so a target in a vehicle is judged by
                        ' the vehicle's velocity.
                        targetVector = ResolveTarget(target).Velocity
                        canCheck = targetVector.Length() < 8.0F
                    End If
                End If

                If Not canCheck Then Return False

                ' The first ray rises 30 units from the context ped and ignores that ped; if it
                ' hits nothing, the target is not visible.
                Dim ray As RaycastResult = World.Raycast(DirectCast(Context, PedContext).Target.Position, DirectCast(Context, PedContext).Target.Position + Vector3.WorldUp * 30.0F, IntersectOptions.Everything, DirectCast(Context, PedContext).Target)
                If Not ray.DitHitAnything Then Return False

                ' The second ray runs from the target to 0.5 below the first hit point and ignores
                ' the target; a clear path, or a hit on the context ped, counts as visible.
                ray = World.Raycast(target.Position, ray.HitCoords + Vector3.WorldDown * 0.5F, IntersectOptions.Everything, target)

                Dim visible As Boolean
                If ray.DitHitAnything Then
                    visible = (ray.HitEntity = DirectCast(Context, PedContext).Target)
                Else
                    visible = True
                End If

                If visible Then Return True
                Return False
            End Function

            Private Function ResolveTarget(ByVal target As Entity) As Entity
                ' A living target is cast to Ped, so it must be a Ped; a dead target is returned
                ' unchanged.
                Dim inVehicle As Boolean = target.IsAlive AndAlso Entity.Exists(DirectCast(target, Ped).CurrentVehicle)
                If inVehicle Then
                    Return DirectCast(target, Ped).CurrentVehicle
                Else
                    Return target
                End If
            End Function

            Friend Sub UpdateTracking()
                Dim current As DateTime = DateTime.Now
                Dim elapsed As TimeSpan = current.Subtract(LastShot)
                ' LastShot limits this body to at most one run per 500 ms.
                Dim due As Boolean = elapsed.TotalMilliseconds > 500.0
                If Not due Then Return

                LastShot = DateTime.Now
                Dim position As Vector3 = DirectCast(Context, PedContext).Target.Position
                ' _forward holds the previous sample's position, and a move of less than one unit
                ' counts as not moved.
                Dim notMoved As Boolean = position.DistanceTo(_forward) < 1.0F

                If notMoved Then
                    current = DateTime.Now
                    elapsed = current.Subtract(LastHit)
                    ' LastHit is refreshed only on samples where the ped moved, so this fires
                    ' after more than 1500 ms without movement.
                    Dim stuck As Boolean = elapsed.TotalMilliseconds > 1500.0
                    If stuck Then
                        MarkStuck(Context)
                        ' The point passed to PushEntity is the current position offset by
                        ' Destination.
                        PushEntity(DirectCast(Context, PedContext).Target, DirectCast(Context, PedContext).Target.Position + DirectCast(Context, PedContext).Destination, False)
                        _forward = DirectCast(Context, PedContext).Target.Position
                    End If
                Else
                    LastHit = DateTime.Now
                End If

                ' Stores this sample's position for the next comparison.
                _forward = DirectCast(Context, PedContext).Target.Position
            End Sub
        End Class
    End Class
End Namespace
