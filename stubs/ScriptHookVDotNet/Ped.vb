' Part of the stand-in for the game's script host API (v2): GTA.Ped, its tasks and weapons.
Imports System.Collections.Generic
Imports GTA.Math
Imports GTA.Native

Namespace GTA
    Public NotInheritable Class Ped
        Inherits Entity

        Public Sub New(handle As Integer)
            MyBase.New(handle)
        End Sub

        ''' <summary>As in v2: the entity's health less 100 (a ped is dead at 0).</summary>
        Public Shadows Property Health As Integer
            Get
                Return MyBase.Health - 100
            End Get
            Set(value As Integer)
                MyBase.Health = value + 100
            End Set
        End Property

        Public Shadows Property MaxHealth As Integer
            Get
                Return MyBase.MaxHealth - 100
            End Get
            Set(value As Integer)
                MyBase.MaxHealth = value + 100
            End Set
        End Property

        Public ReadOnly Property Task As Tasks
            Get
                Return New Tasks(Me)
            End Get
        End Property

        Public ReadOnly Property Weapons As WeaponCollection
            Get
                Return New WeaponCollection(Me)
            End Get
        End Property

        Public ReadOnly Property IsHuman As Boolean
            Get
                Return Exists() AndAlso Not Model.IsAnimal(S().ModelHash)
            End Get
        End Property

        Public ReadOnly Property IsPlayer As Boolean
            Get
                Return S().IsPlayer
            End Get
        End Property

        Public ReadOnly Property IsRagdoll As Boolean
            Get
                Return S().IsRagdoll
            End Get
        End Property

        Public Property CanRagdoll As Boolean
            Get
                Return S().CanRagdoll
            End Get
            Set(value As Boolean)
                S().CanRagdoll = value
            End Set
        End Property

        Public ReadOnly Property IsGettingUp As Boolean
            Get
                Dim st = S()
                Return Not st.IsRagdoll AndAlso StandIn.GameTime < st.GettingUpUntil
            End Get
        End Property

        Public Function IsInVehicle() As Boolean
            Return Exists(CurrentVehicle)
        End Function

        Public Function IsInVehicle(vehicle As Vehicle) As Boolean
            Return vehicle IsNot Nothing AndAlso S().VehicleHandle = vehicle.Handle AndAlso vehicle.Exists()
        End Function

        Public ReadOnly Property CurrentVehicle As Vehicle
            Get
                Dim h As Integer = S().VehicleHandle
                If h = 0 OrElse StandIn.GetState(h) Is Nothing Then Return Nothing
                Return New Vehicle(h)
            End Get
        End Property

        Public ReadOnly Property SeatIndex As VehicleSeat
            Get
                Return CType(S().Seat, VehicleSeat)
            End Get
        End Property

        Public ReadOnly Property IsOnFoot As Boolean
            Get
                Return Not IsInVehicle()
            End Get
        End Property

        Public ReadOnly Property IsFleeing As Boolean
            Get
                Return S().Task.StartsWith("FleeFrom")
            End Get
        End Property

        Public ReadOnly Property IsInCombat As Boolean
            Get
                Return S().Task.StartsWith("FightAgainst")
            End Get
        End Property

        Public Function IsInCombatAgainst(target As Ped) As Boolean
            Return target IsNot Nothing AndAlso S().Task = "FightAgainst #" & target.Handle
        End Function

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return S().Task.StartsWith("RunTo") OrElse IsFleeing
            End Get
        End Property

        ''' <summary>The player shoots on every frame the Attack control is held with a weapon drawn (other peds don't shoot).</summary>
        Public ReadOnly Property IsShooting As Boolean
            Get
                Return S().IsPlayer AndAlso S().CurrentWeapon <> CInt(WeaponHash.Unarmed) AndAlso StandIn.HeldControls.Contains(CInt(Control.Attack)) AndAlso Not IsDead
            End Get
        End Property

        Public Property BlockPermanentEvents As Boolean
            Get
                Return S().BlockPermanentEvents
            End Get
            Set(value As Boolean)
                S().BlockPermanentEvents = value
            End Set
        End Property

        ''' <summary>
        ''' Once the ped exists, this stub returns the Bone value itself. The real API asks the game
        ''' for the bone's index in the ped's skeleton, and that index generally differs from the
        ''' bone id.
        ''' </summary>
        Public Overloads Function GetBoneIndex(boneId As Bone) As Integer
            If Not Exists() Then Return -1
            Return CInt(boneId)
        End Function

        Public Overloads Function GetBoneCoord(boneId As Bone) As Vector3
            Return GetBoneCoord(boneId, Vector3.Zero)
        End Function

        Public Overloads Function GetBoneCoord(boneId As Bone, offset As Vector3) As Vector3
            Dim st = S()
            Return StandIn.OffsetToWorld(st, StandIn.BoneOffset(st, CInt(boneId)) + offset)
        End Function

        Public Sub Kill()
            MyBase.Health = 0
        End Sub

        ''' <summary>
        ''' This stub only records a note. The real method has the game clear the blood on the ped.
        ''' </summary>
        Public Sub ClearBloodDamage()
            StandIn.Note("CLEAR_PED_BLOOD_DAMAGE #" & Handle)
        End Sub

        ''' <summary>Where the shot of this frame hit: a ray from the right hand straight ahead, 100 m (Zero when the ped did not shoot or hit nothing).</summary>
        Public Function GetLastWeaponImpactPosition() As Vector3
            If Not IsShooting Then Return Vector3.Zero
            Dim r = World.Raycast(GetBoneCoord(Bone.SKEL_R_Hand), ForwardVector, 100, IntersectOptions.Everything, Me)
            Return If(r.DitHitAnything, r.HitCoords, Vector3.Zero)
        End Function

        ''' <summary>
        ''' This stub only writes a log line. The real method has the game reset the ped's clothing
        ''' components to their defaults.
        ''' </summary>
        Public Sub SetDefaultClothes()
            StandIn.Log("clothes", StandIn.EntityLabel(Handle) & " default")
        End Sub

        Public ReadOnly Property Style As Style
            Get
                Return New Style(Me)
            End Get
        End Property

    End Class

    ''' <summary>Ped.Style: the ped's clothes.</summary>
    Public NotInheritable Class Style
        Private ReadOnly _ped As Ped

        Friend Sub New(ped As Ped)
            _ped = ped
        End Sub

        Public Sub SetDefaultClothes()
            _ped.SetDefaultClothes()
        End Sub

    End Class

    ''' <summary>Ped.Task (v2's Tasks; TaskInvoker is the name the mod's proxies cast to).</summary>
    Public NotInheritable Class Tasks
        Inherits TaskInvoker

        Friend Sub New(ped As Ped)
            MyBase.New(ped)
        End Sub
    End Class

    ''' <summary>A ped's tasks: each sets the ped's current task (and, for movement, where it goes).</summary>
    Public Class TaskInvoker
        Private ReadOnly _ped As Ped

        Friend Sub New(ped As Ped)
            _ped = ped
        End Sub

        Private Sub SetTask(text As String, Optional target As Vector3? = Nothing, Optional speed As Single = 0)
            Dim st = _ped.S()
            st.Task = text
            StandIn.SetMove(st, target, speed)
            StandIn.Note("task #" & _ped.Handle & " " & text)
        End Sub

        Private Shared Function Label(e As Entity) As String
            Return If(e Is Nothing, "none", "#" & e.Handle)
        End Function

        Public Sub ClearAll()
            SetTask("")
            StandIn.StopAnim(_ped.S())
        End Sub

        Public Sub ClearAllImmediately()
            Dim st = _ped.S()
            If st.VehicleHandle <> 0 Then
                Dim v = StandIn.GetState(st.VehicleHandle)
                If v IsNot Nothing Then st.Position = StandIn.OffsetToWorld(v, New Vector3(-1.5F, 0, 0.5F))
                st.VehicleHandle = 0 : st.Seat = -3
            End If
            ClearAll()
        End Sub

        Public Sub ClearSecondary()
            StandIn.Note("task #" & _ped.Handle & " ClearSecondary")
        End Sub

        Public Sub ClearAnimation(animSet As String, animName As String)
            Dim st = StandIn.AnimOf(_ped.S(), animSet, animName)
            If st.AnimDict = animSet AndAlso st.AnimName = animName Then StandIn.StopAnim(st)
        End Sub

        Public Sub PlayAnimation(animDict As String, animName As String)
            PlayAnimation(animDict, animName, 8.0F, -1, AnimationFlags.None)
        End Sub

        ''' <summary>
        ''' This stub ignores blendInSpeed. The real method passes it to the game's play-animation
        ''' task along with the duration and flags.
        ''' </summary>
        Public Sub PlayAnimation(animDict As String, animName As String, blendInSpeed As Single, duration As Integer, flags As AnimationFlags)
            StandIn.PlayAnim(_ped.S(), animDict, animName, duration, CInt(flags))
        End Sub

        Public Sub FightAgainst(target As Ped)
            SetTask("FightAgainst " & Label(target))
        End Sub

        ''' <summary>
        ''' This stub ignores duration, so the fight task gets no time limit. The real overload
        ''' gives the game a timed combat task.
        ''' </summary>
        Public Sub FightAgainst(target As Ped, duration As Integer)
            SetTask("FightAgainst " & Label(target))
        End Sub

        Public Sub FleeFrom(position As Vector3)
            FleeFrom(position, -1)
        End Sub

        Public Sub FleeFrom(position As Vector3, duration As Integer)
            Dim away As Vector3 = _ped.Position - position
            away.Z = 0
            If away = Vector3.Zero Then away = Vector3.RelativeFront
            SetTask("FleeFrom " & StandIn.Format(position), _ped.Position + Vector3.Normalize(away) * 100, 5)
        End Sub

        Public Sub FleeFrom(ped As Ped)
            FleeFrom(ped, -1)
        End Sub

        Public Sub FleeFrom(ped As Ped, duration As Integer)
            If ped IsNot Nothing Then FleeFrom(ped.Position, duration)
        End Sub

        Public Sub [GoTo](position As Vector3)
            [GoTo](position, False, -1)
        End Sub

        ''' <summary>
        ''' This stub ignores ignorePaths and timeout, and every call sets the same move at walking
        ''' speed. The real method uses ignorePaths to choose between a straight-line task and a
        ''' path-following task, and passes the timeout on.
        ''' </summary>
        Public Sub [GoTo](position As Vector3, ignorePaths As Boolean, Optional timeout As Integer = -1)
            SetTask("GoTo " & StandIn.Format(position), position, 1.4F)
        End Sub

        Public Sub [GoTo](target As Entity)
            If target IsNot Nothing Then [GoTo](target.Position)
        End Sub

        Public Sub RunTo(position As Vector3)
            RunTo(position, False, -1)
        End Sub

        Public Sub RunTo(position As Vector3, ignorePaths As Boolean, Optional timeout As Integer = -1)
            SetTask("RunTo " & StandIn.Format(position), position, 5)
        End Sub

        Public Sub WanderAround()
            SetTask("WanderAround")
        End Sub

        Public Sub WanderAround(position As Vector3, radius As Single)
            SetTask("WanderAround " & StandIn.Format(position) & " " & radius)
        End Sub

        Public Sub LookAt(target As Entity, Optional duration As Integer = -1)
            StandIn.Note("task #" & _ped.Handle & " LookAt " & Label(target))
        End Sub

        Public Sub LookAt(position As Vector3, Optional duration As Integer = -1)
            StandIn.Note("task #" & _ped.Handle & " LookAt " & StandIn.Format(position))
        End Sub

        Public Sub TurnTo(target As Entity, Optional duration As Integer = -1)
            If target IsNot Nothing Then TurnTo(target.Position, duration)
        End Sub

        ''' <summary>
        ''' This stub sets the heading at once. The real task makes the ped turn toward the point
        ''' over time.
        ''' </summary>
        Public Sub TurnTo(position As Vector3, Optional duration As Integer = -1)
            Dim d As Vector3 = position - _ped.Position
            If d.X <> 0 OrElse d.Y <> 0 Then _ped.Heading = d.ToHeading()
            SetTask("TurnTo " & StandIn.Format(position))
        End Sub

        Public Sub StandStill(duration As Integer)
            SetTask("StandStill")
        End Sub

        Public Sub AimAt(target As Entity, duration As Integer)
            SetTask("AimAt " & Label(target))
        End Sub

        Public Sub AimAt(target As Vector3, duration As Integer)
            SetTask("AimAt " & StandIn.Format(target))
        End Sub

        Public Sub Cower(Optional duration As Integer = -1)
            SetTask("Cower")
        End Sub

        Public Sub WarpIntoVehicle(vehicle As Vehicle, seat As VehicleSeat)
            If vehicle Is Nothing Then Return
            Dim st = _ped.S()
            st.VehicleHandle = vehicle.Handle
            st.Seat = CInt(seat)
            st.Velocity = Vector3.Zero
            SetTask("")
            StandIn.Log("enter", StandIn.EntityLabel(_ped.Handle) & " into " & StandIn.EntityLabel(vehicle.Handle) & " seat " & seat.ToString())
        End Sub

        Public Sub LeaveVehicle()
            Dim v = _ped.CurrentVehicle
            If v IsNot Nothing Then LeaveVehicle(v, True)
        End Sub

        ''' <summary>
        ''' This stub moves the ped out instantly, to the left side for seats -1 and 1 and to the
        ''' right side for the others, and it ignores closeDoor. In the game, leaving a vehicle
        ''' plays an exit over time.
        ''' </summary>
        Public Sub LeaveVehicle(vehicle As Vehicle, closeDoor As Boolean)
            Dim st = _ped.S()
            If vehicle Is Nothing OrElse st.VehicleHandle <> vehicle.Handle Then Return
            st.Position = vehicle.GetOffsetInWorldCoords(New Vector3(If(st.Seat = -1 OrElse st.Seat = 1, -1.5F, 1.5F), 0, 0.5F))
            st.VehicleHandle = 0 : st.Seat = -3
            StandIn.Log("leave", StandIn.EntityLabel(_ped.Handle) & " from " & StandIn.EntityLabel(vehicle.Handle))
        End Sub

        Public Sub WarpOutOfVehicle(vehicle As Vehicle)
            LeaveVehicle(vehicle, False)
        End Sub
    End Class

    Public NotInheritable Class WeaponCollection
        Private ReadOnly _owner As Ped

        Friend Sub New(owner As Ped)
            _owner = owner
        End Sub

        Public ReadOnly Property Current As Weapon
            Get
                Return New Weapon(_owner, CType(_owner.S().CurrentWeapon, WeaponHash))
            End Get
        End Property

        Default Public ReadOnly Property Item(hash As WeaponHash) As Weapon
            Get
                Return New Weapon(_owner, hash)
            End Get
        End Property

        Public Function HasWeapon(hash As WeaponHash) As Boolean
            Return hash = WeaponHash.Unarmed OrElse _owner.S().Weapons.ContainsKey(CInt(hash))
        End Function

        Public Function Give(hash As WeaponHash, ammoCount As Integer, equipNow As Boolean, isAmmoLoaded As Boolean) As Weapon
            Dim st = _owner.S()
            Dim ammo As Integer = 0
            st.Weapons.TryGetValue(CInt(hash), ammo)
            st.Weapons(CInt(hash)) = ammo + ammoCount
            If equipNow Then st.CurrentWeapon = CInt(hash)
            StandIn.Log("weapon", StandIn.EntityLabel(_owner.Handle) & " given " & hash.ToString())
            Return New Weapon(_owner, hash)
        End Function

        Public Function [Select](hash As WeaponHash) As Boolean
            Return [Select](hash, True)
        End Function

        ''' <summary>
        ''' This stub ignores equipNow and always makes the weapon current. The real method passes
        ''' equipNow to the game.
        ''' </summary>
        Public Function [Select](hash As WeaponHash, equipNow As Boolean) As Boolean
            If Not HasWeapon(hash) Then Return False
            _owner.S().CurrentWeapon = CInt(hash)
            Return True
        End Function

        Public Function [Select](weapon As Weapon) As Boolean
            Return weapon IsNot Nothing AndAlso [Select](weapon.Hash)
        End Function

        Public Sub Remove(hash As WeaponHash)
            Dim st = _owner.S()
            st.Weapons.Remove(CInt(hash))
            If st.CurrentWeapon = CInt(hash) Then st.CurrentWeapon = CInt(WeaponHash.Unarmed)
        End Sub

        Public Sub RemoveAll()
            Dim st = _owner.S()
            st.Weapons.Clear()
            st.CurrentWeapon = CInt(WeaponHash.Unarmed)
            StandIn.Log("weapon", StandIn.EntityLabel(_owner.Handle) & " all removed")
        End Sub

        Public Sub Drop()
            Remove(Current.Hash)
        End Sub
    End Class

    Public NotInheritable Class Weapon
        Private ReadOnly _owner As Ped
        Private ReadOnly _hash As WeaponHash

        Friend Sub New(owner As Ped, hash As WeaponHash)
            _owner = owner
            _hash = hash
        End Sub

        Public ReadOnly Property Hash As WeaponHash
            Get
                Return _hash
            End Get
        End Property

        Public Property Ammo As Integer
            Get
                Dim a As Integer = 0
                _owner.S().Weapons.TryGetValue(CInt(_hash), a)
                Return a
            End Get
            Set(value As Integer)
                If _hash <> WeaponHash.Unarmed Then _owner.S().Weapons(CInt(_hash)) = value
            End Set
        End Property

        ''' <summary>
        ''' This stub fakes the clip as the total ammo capped at 30, and its setter can only raise
        ''' the total. The real property reads and writes the game's clip count for the weapon.
        ''' </summary>
        Public Property AmmoInClip As Integer
            Get
                Return System.Math.Min(Ammo, 30)
            End Get
            Set(value As Integer)
                If Ammo < value Then Ammo = value
            End Set
        End Property

    End Class
End Namespace
