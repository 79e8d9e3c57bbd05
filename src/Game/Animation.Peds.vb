Imports System.Collections.Generic
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    Partial Module Animation
#Region "Peds and entities"
        ''' <summary>Moves the entity to position (SET_ENTITY_COORDS); keepVelocity gives it its speed back afterwards.</summary>
        Public Sub SetPosition(entity As Entity, position As Vector3, keepVelocity As Boolean)
            If entity Is Nothing OrElse Not entity.Exists() Then Return
            Dim velocity As Vector3 = entity.Velocity
            [Function].Call(Hash.SET_ENTITY_COORDS, entity, position.X, position.Y, position.Z, False, False, False, False)
            If keepVelocity Then entity.Velocity = velocity
        End Sub

        ''' <summary>What the entity is proof against (SET_ENTITY_PROOFS).</summary>
        Public Sub SetProofs(entity As Entity, bullet As Boolean, fire As Boolean, explosion As Boolean, collision As Boolean, melee As Boolean, p6 As Boolean, p7 As Boolean, drown As Boolean)
            If entity Is Nothing OrElse Not entity.Exists() Then Return
            [Function].Call(Hash.SET_ENTITY_PROOFS, entity, bullet, fire, explosion, collision, melee, p6, p7, drown)
        End Sub

        ''' <summary>
        ''' Takes amount off the ped's health (off its armour first when armorFirst is set); when it
        ''' dies of it, attacker is the one it was killed by.
        ''' </summary>
        Public Sub DamagePed(ped As Ped, amount As Integer, attacker As Ped, armorFirst As Boolean)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            If attacker IsNot Nothing AndAlso attacker.Exists() AndAlso ped.Health - amount <= 100 Then
                [Function].Call(Hash.SET_PED_SOURCE_OF_DEATH, ped, attacker)
            End If
            [Function].Call(Hash.APPLY_DAMAGE_TO_PED, ped, amount, armorFirst)
        End Sub

        ''' <summary>Ends the line of speech the ped is saying.</summary>
        Public Sub StopSpeech(ped As Ped, blend As Double)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            [Function].Call(Hash.STOP_CURRENT_PLAYING_AMBIENT_SPEECH, ped)
        End Sub

        ''' <summary>Ends the ped's secondary (upper-body) task, such as a scripted hold anim.</summary>
        Public Sub StopPedSecondaryTask(ped As Ped, blendOut As Double)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            [Function].Call(Hash.CLEAR_PED_SECONDARY_TASK, ped)
        End Sub

        ''' <summary>
        ''' How the ped takes hits for this frame: stunTimeMs on the ground after a stun, whether bumps
        ''' by the player ragdoll it, whether it can be knocked off a vehicle.
        ''' </summary>
        Public Sub SetRagdollBlocking(ped As Ped, stunTimeMs As Integer, canRagdoll As Boolean, canBeKnockedOff As Boolean)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            [Function].Call(Hash.SET_PED_MIN_GROUND_TIME_FOR_STUNGUN, ped, stunTimeMs)
            [Function].Call(Hash.SET_PED_CAN_RAGDOLL_FROM_PLAYER_IMPACT, ped, canRagdoll)
            [Function].Call(Hash.SET_PED_CAN_BE_KNOCKED_OFF_VEHICLE, ped, If(canBeKnockedOff, 0, 1))
        End Sub

        ''' <summary>True when the entity's velocity (plus offset, in world axes) points ahead of it.</summary>
        Public Function IsMovingForward(entity As Entity, offset As Vector3) As Boolean
            If entity Is Nothing OrElse Not entity.Exists() Then Return False
            Dim relative As Vector3 = entity.GetOffsetFromWorldCoords(entity.Position + entity.Velocity + offset)
            Return relative.Y >= 0
        End Function

        ''' <summary>
        ''' True when b touches a, or the gap between them (their distance less the half-widths of
        ''' their models) is below margin.
        ''' </summary>
        Public Function IsTouching(a As Entity, b As Entity, margin As Double) As Boolean
            If a Is Nothing OrElse b Is Nothing OrElse Not a.Exists() OrElse Not b.Exists() Then Return False
            If a.IsTouching(b) Then Return True
            Dim gap As Double = a.Position.DistanceTo(b.Position) - HalfWidth(a) - HalfWidth(b)
            Return gap < margin
        End Function

        Private Function HalfWidth(entity As Entity) As Double
            Dim size As Vector3 = entity.Model.GetDimensions()
            Return System.Math.Max(size.X, size.Y) / 2
        End Function

        ''' <summary>True when the entity is less than height above the ground (height -1: 2 units).</summary>
        Public Function IsNearGround(entity As Entity, height As Double) As Boolean
            If entity Is Nothing OrElse Not entity.Exists() Then Return False
            If height = -1 Then height = 2.0
            Return entity.HeightAboveGround < height
        End Function

        ''' <summary>
        ''' Dents the vehicle as DamageVehicle does; with ejectOccupants its occupants (the driver
        ''' only with includeDriver) are taken out and left beside it. Returns the peds taken out.
        ''' </summary>
        Public Function DamageVehicleAndEject(vehicle As Vehicle, position As Vector3, damage As Double, radius As Double, engineDamage As Double, scale As Double, bodyFraction As Double, ejectOccupants As Boolean, includeDriver As Boolean) As List(Of Ped)
            Dim ejected As New List(Of Ped)
            If vehicle Is Nothing OrElse Not vehicle.Exists() Then Return ejected
            DamageVehicle(vehicle, position, damage, radius, engineDamage, scale, bodyFraction)
            If Not ejectOccupants Then Return ejected
            Dim occupants As New List(Of Ped)
            If includeDriver AndAlso vehicle.Driver IsNot Nothing AndAlso vehicle.Driver.Exists() Then occupants.Add(vehicle.Driver)
            For Each passenger As Ped In vehicle.Passengers
                If passenger IsNot Nothing AndAlso passenger.Exists() Then occupants.Add(passenger)
            Next
            Dim side As Single = 1.0F
            For Each occupant As Ped In occupants
                ' Left and right of the vehicle in turn, clear of its body.
                SetPosition(occupant, vehicle.GetOffsetInWorldCoords(New Vector3(side * CSng(HalfWidth(vehicle) + 1.0), 0.0F, 0.5F)), False)
                side = -side
                ejected.Add(occupant)
            Next
            Return ejected
        End Function

        ''' <summary>Waits, frame by frame, until the entity exists, at most timeoutMs ms; True when it does.</summary>
        Public Function WaitForEntity(entity As Entity, timeoutMs As Integer) As Boolean
            Dim start As Integer = GTA.Game.GameTime
            While entity Is Nothing OrElse Not entity.Exists()
                If GTA.Game.GameTime - start >= timeoutMs Then Return False
                Script.Yield()
            End While
            Return True
        End Function

        ''' <summary>
        ''' A camera shake felt near position: when the gameplay camera is within range of it, the shake
        ''' runs with amplitude scaled down by the distance (full at the position, none at range).
        ''' </summary>
        Public Sub ShakeCameraNear(shakeType As Integer, amplitude As Double, position As Vector3, range As Double)
            Dim distance As Double = GameplayCamera.Position.DistanceTo(position)
            If range <= 0 OrElse distance >= range Then Return
            GameplayCamera.Shake(CType(shakeType, GTA.CameraShake), CSng(amplitude * (1.0 - distance / range)))
        End Sub

        ''' <summary>
        ''' The entity nearest to the ray origin + direction × t (0 &lt;= t &lt;= maxDistance) among those
        ''' of the allowed kinds whose position (for peds: the bone) lies within radius of the ray:
        ''' source, the handles in ignored and, unless includePlayer, the player and (with
        ''' skipPlayerVehicle) the player's vehicle are left out; aliveOnly leaves out the dead;
        ''' onScreenOnly the ones off screen. nearestToRay picks the one closest to the ray, else the
        ''' one closest along it. Nothing when none fits.
        ''' </summary>
        Public Function FindTarget(source As Entity, radius As Double, peds As Boolean, vehicles As Boolean, props As Boolean, ignored As List(Of Integer), aliveOnly As Boolean, origin As Vector3, direction As Vector3, includePlayer As Boolean, skipPlayerVehicle As Boolean, nearestToRay As Boolean, maxDistance As Double, onScreenOnly As Boolean, bone As Bone, p16 As Boolean) As Entity
            Dim dir As Vector3 = direction.Normalized
            Dim centre As Vector3 = origin + dir * CSng(maxDistance / 2)
            Dim reach As Single = CSng(maxDistance / 2 + radius)
            Dim candidates As New List(Of Entity)
            If peds Then candidates.AddRange(World.GetNearbyPeds(centre, reach))
            If vehicles Then candidates.AddRange(World.GetNearbyVehicles(centre, reach))
            If props Then candidates.AddRange(World.GetNearbyProps(centre, reach))
            Dim player As Ped = GTA.Game.Player.Character
            Dim playerVehicle As Vehicle = Nothing
            If player IsNot Nothing AndAlso player.Exists() AndAlso player.IsInVehicle() Then playerVehicle = player.CurrentVehicle
            Dim best As Entity = Nothing
            Dim bestScore As Double = Double.MaxValue
            For Each candidate As Entity In candidates
                If candidate Is Nothing OrElse Not candidate.Exists() Then Continue For
                If source IsNot Nothing AndAlso candidate.Handle = source.Handle Then Continue For
                If ignored IsNot Nothing AndAlso ignored.Contains(candidate.Handle) Then Continue For
                If Not includePlayer AndAlso player IsNot Nothing AndAlso candidate.Handle = player.Handle Then Continue For
                If skipPlayerVehicle AndAlso playerVehicle IsNot Nothing AndAlso candidate.Handle = playerVehicle.Handle Then Continue For
                If aliveOnly AndAlso candidate.IsDead Then Continue For
                If onScreenOnly AndAlso Not candidate.IsOnScreen Then Continue For
                Dim point As Vector3 = candidate.Position
                If TypeOf candidate Is Ped Then
                    Dim boneIndex As Integer = [Function].Call(Of Integer)(Hash.GET_PED_BONE_INDEX, candidate, CInt(bone))
                    point = [Function].Call(Of Vector3)(Hash.GET_WORLD_POSITION_OF_ENTITY_BONE, candidate, boneIndex)
                    If point = Vector3.Zero Then point = candidate.Position
                End If
                Dim t As Single = Vector3.Dot(point - origin, dir)
                If t < 0 OrElse t > maxDistance Then Continue For
                Dim off As Single = point.DistanceTo(origin + dir * t)
                If off > radius Then Continue For
                Dim score As Double = If(nearestToRay, off, t)
                If score < bestScore Then
                    bestScore = score
                    best = candidate
                End If
            Next
            Return best
        End Function
#End Region
    End Module
End Namespace
