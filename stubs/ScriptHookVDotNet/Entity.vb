' Part of the stand-in for the game's script host API (v2): GTA.Entity over the in-memory world.
Imports GTA.Math

Namespace GTA
    Public MustInherit Class Entity
        Private ReadOnly _handle As Integer

        Protected Sub New(handle As Integer)
            _handle = handle
        End Sub

        Public ReadOnly Property Handle As Integer
            Get
                Return _handle
            End Get
        End Property

        ''' <summary>The entity's state in the stand-in's world (Nothing once deleted).</summary>
        Public ReadOnly Property State As EntityState
            Get
                Return StandIn.GetState(_handle)
            End Get
        End Property

        Friend Function S() As EntityState
            Dim st = StandIn.GetState(_handle)
            If st Is Nothing Then Return New EntityState() With {.Health = 0, .MaxHealth = 0, .Dead = True, .Handle = _handle}
            Return st
        End Function

        Public Shared Function FromHandle(handle As Integer) As Entity
            Dim st = StandIn.GetState(handle)
            If st Is Nothing Then Return Nothing
            Select Case st.Kind
                Case EntityKind.Ped : Return New Ped(handle)
                Case EntityKind.Vehicle : Return New Vehicle(handle)
                Case Else : Return New Prop(handle)
            End Select
        End Function

        Public Function Exists() As Boolean
            Return StandIn.GetState(_handle) IsNot Nothing
        End Function

        Public Shared Function Exists(entity As Entity) As Boolean
            Return entity IsNot Nothing AndAlso entity.Exists()
        End Function

        Public Sub Delete()
            StandIn.DeleteEntity(_handle)
        End Sub

        Public Sub MarkAsNoLongerNeeded()
            S().Persistent = False
        End Sub

        Public Property IsPersistent As Boolean
            Get
                Return S().Persistent
            End Get
            Set(value As Boolean)
                S().Persistent = value
            End Set
        End Property

        Public Property Position As Vector3
            Get
                Return StandIn.WorldPosition(S())
            End Get
            Set(value As Vector3)
                Dim st = S()
                st.Position = value
                If st.Kind = EntityKind.Ped AndAlso st.VehicleHandle <> 0 Then st.VehicleHandle = 0 : st.Seat = -3
            End Set
        End Property

        Public Property Rotation As Vector3
            Get
                Return StandIn.WorldRotation(S())
            End Get
            Set(value As Vector3)
                S().Rotation = value
            End Set
        End Property

        Public Property Heading As Single
            Get
                Dim h As Single = Rotation.Z Mod 360.0F
                If h < 0 Then h += 360.0F
                Return h
            End Get
            Set(value As Single)
                Dim st = S()
                st.Rotation = New Vector3(st.Rotation.X, st.Rotation.Y, value)
            End Set
        End Property

        Public Property Velocity As Vector3
            Get
                Return S().Velocity
            End Get
            Set(value As Vector3)
                S().Velocity = value
            End Set
        End Property

        Public ReadOnly Property ForwardVector As Vector3
            Get
                Return StandIn.OffsetToWorld(S(), Vector3.RelativeFront) - Position
            End Get
        End Property

        Public ReadOnly Property UpVector As Vector3
            Get
                ' In this stub this is always the world's up axis, whatever the entity's rotation.
                ' In the game the property gives the entity's own up direction, which tilts with
                ' it.
                Return Vector3.WorldUp
            End Get
        End Property

        ''' <summary>The entity's health (a ped dies at 100 and below, anything else at 0).</summary>
        Public Property Health As Integer
            Get
                Return S().Health
            End Get
            Set(value As Integer)
                Dim st = S()
                st.Health = value
                If value <= If(st.Kind = EntityKind.Ped, 100, 0) AndAlso Not st.Dead Then
                    st.Dead = True
                    StandIn.Log("death", StandIn.EntityLabel(_handle))
                End If
            End Set
        End Property

        Public Property MaxHealth As Integer
            Get
                Return S().MaxHealth
            End Get
            Set(value As Integer)
                S().MaxHealth = value
            End Set
        End Property

        Public ReadOnly Property IsDead As Boolean
            Get
                Return S().Dead
            End Get
        End Property

        Public ReadOnly Property IsAlive As Boolean
            Get
                Return Not IsDead
            End Get
        End Property

        Public ReadOnly Property Model As Model
            Get
                Return New Model(S().ModelHash)
            End Get
        End Property

        Public Property IsVisible As Boolean
            Get
                Return S().Visible
            End Get
            Set(value As Boolean)
                Dim st = S()
                If st.Visible <> value Then StandIn.Log("visible", StandIn.EntityLabel(_handle) & " " & value.ToString().ToLowerInvariant())
                st.Visible = value
            End Set
        End Property

        Public Property Alpha As Integer
            Get
                Return S().Alpha
            End Get
            Set(value As Integer)
                S().Alpha = value
            End Set
        End Property

        Public Sub ResetAlpha()
            S().Alpha = 255
        End Sub

        Public Property FreezePosition As Boolean
            Get
                Return S().Frozen
            End Get
            Set(value As Boolean)
                Dim st = S()
                st.Frozen = value
                If value Then st.Velocity = Vector3.Zero
            End Set
        End Property

        Public Property HasCollision As Boolean
            Get
                Return S().Collision
            End Get
            Set(value As Boolean)
                S().Collision = value
            End Set
        End Property

        Public Property IsCollisionEnabled As Boolean
            Get
                Return S().Collision
            End Get
            Set(value As Boolean)
                S().Collision = value
            End Set
        End Property

        Public Property HasGravity As Boolean
            Get
                Return S().Gravity
            End Get
            Set(value As Boolean)
                S().Gravity = value
            End Set
        End Property

        Public Property IsInvincible As Boolean
            Get
                Return S().Invincible
            End Get
            Set(value As Boolean)
                S().Invincible = value
            End Set
        End Property

        Public WriteOnly Property MaxSpeed As Single
            Set(value As Single)
                S().MaxSpeed = value
            End Set
        End Property

        Public ReadOnly Property IsInAir As Boolean
            Get
                Dim st = S()
                Return st.AttachedTo = 0 AndAlso st.VehicleHandle = 0 AndAlso Position.Z > StandIn.GroundZ + StandIn.GroundOffset(st) + 0.3F
            End Get
        End Property

        Public ReadOnly Property HeightAboveGround As Single
            Get
                ' This stub measures from one ground height that does not depend on where the
                ' entity stands. In the game this is the height over the ground beneath the
                ' entity.
                Return Position.Z - StandIn.GroundZ
            End Get
        End Property

        Public ReadOnly Property IsOnScreen As Boolean
            Get
                ' In this stub, a visible entity within 150 units of the gameplay camera counts as
                ' on screen, even if it is behind the camera. The game's property asks whether the
                ' entity is actually rendered in view.
                Return S().Visible AndAlso Position.DistanceTo(GameplayCamera.Position) < 150
            End Get
        End Property

        Public ReadOnly Property HasCollidedWithAnything As Boolean
            Get
                Return S().HasCollided
            End Get
        End Property

        Public Function IsAttached() As Boolean
            Return S().AttachedTo <> 0
        End Function

        Public Function IsAttachedTo(entity As Entity) As Boolean
            Return entity IsNot Nothing AndAlso S().AttachedTo = entity.Handle AndAlso entity.Handle <> 0
        End Function

        Public Function GetEntityAttachedTo() As Entity
            Return Entity.FromHandle(S().AttachedTo)
        End Function

        Public Sub AttachTo(entity As Entity, boneIndex As Integer)
            AttachTo(entity, boneIndex, Vector3.Zero, Vector3.Zero)
        End Sub

        Public Sub AttachTo(entity As Entity, boneIndex As Integer, position As Vector3, rotation As Vector3)
            StandIn.Attach(_handle, If(entity Is Nothing, 0, entity.Handle), boneIndex, position, rotation)
        End Sub

        Public Sub Detach()
            StandIn.Detach(_handle)
        End Sub

        Public Function GetOffsetInWorldCoords(offset As Vector3) As Vector3
            Return StandIn.OffsetToWorld(S(), offset)
        End Function

        Public Function GetOffsetFromWorldCoords(worldCoords As Vector3) As Vector3
            Return StandIn.WorldToOffset(S(), worldCoords)
        End Function

        Public Function GetBoneIndex(boneName As String) As Integer
            Return StandIn.BoneIndexByName(S(), boneName)
        End Function

        Public Function HasBone(boneName As String) As Boolean
            Return GetBoneIndex(boneName) <> -1
        End Function

        Public Function GetBoneCoord(boneName As String) As Vector3
            Return GetBoneCoord(GetBoneIndex(boneName))
        End Function

        Public Function GetBoneCoord(boneIndex As Integer) As Vector3
            Dim st = S()
            Return StandIn.OffsetToWorld(st, StandIn.BoneOffset(st, boneIndex))
        End Function

        Public Sub ApplyForce(direction As Vector3)
            ApplyForce(direction, Vector3.Zero)
        End Sub

        Public Sub ApplyForce(direction As Vector3, rotation As Vector3)
            ApplyForce(direction, rotation, ForceType.MaxForceRot2)
        End Sub

        ''' <summary>
        ''' This stub only adds direction to the velocity, ignoring rotation and forceType. In the
        ''' game both are passed on to the native that applies the force.
        ''' </summary>
        Public Sub ApplyForce(direction As Vector3, rotation As Vector3, forceType As ForceType)
            Dim st = S()
            If st.Frozen Then Return
            st.Velocity = st.Velocity + direction
        End Sub

        ''' <summary>True when the two entities' boxes overlap (both with collision).</summary>
        Public Function IsTouching(entity As Entity) As Boolean
            If Not Exists(entity) OrElse Not Exists() Then Return False
            Return StandIn.Touching(S(), entity.S())
        End Function

        Public Sub SetNoCollision(entity As Entity, toggle As Boolean)
            ' This stub only records a note and changes no state. In the game this stops the two
            ' entities from colliding with each other.
            StandIn.Note("SET_ENTITY_NO_COLLISION_ENTITY " & _handle & " " & If(entity Is Nothing, 0, entity.Handle) & " " & toggle)
        End Sub

        Public Sub ClearLastWeaponDamage()
            ' This stub only records a note. In the game this clears the record of the last weapon
            ' that damaged the entity.
            StandIn.Note("CLEAR_ENTITY_LAST_WEAPON_DAMAGE #" & _handle)
        End Sub

        Public Function AddBlip() As Blip
            Return Blip.Create(Position, _handle)
        End Function

        Public Shared Operator =(left As Entity, right As Entity) As Boolean
            If left Is Nothing Then Return right Is Nothing
            If right Is Nothing Then Return False
            Return left.Handle = right.Handle
        End Operator

        Public Shared Operator <>(left As Entity, right As Entity) As Boolean
            Return Not left = right
        End Operator

        Public Overloads Function Equals(entity As Entity) As Boolean
            Return entity IsNot Nothing AndAlso entity.Handle = _handle
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Entity AndAlso DirectCast(obj, Entity).Handle = _handle
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _handle
        End Function
    End Class

    Public NotInheritable Class Prop
        Inherits Entity

        Public Sub New(handle As Integer)
            MyBase.New(handle)
        End Sub
    End Class
End Namespace
