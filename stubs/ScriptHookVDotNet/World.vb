' Part of the stand-in for the game's script host API (v2): GTA.World, raycasts, cameras and blips.
Imports System.Collections.Generic
Imports System.Drawing
Imports GTA.Math

Namespace GTA
    Public NotInheritable Class World
        Private Sub New()
        End Sub

        Private Shared _renderingCamera As Camera

        Friend Shared Sub Clear()
            _renderingCamera = Nothing
            Camera.Clear()
            Blip.Clear()
            GameplayCamera.RelativeHeading = 0
            GameplayCamera.RelativePitch = 0
            GameplayCamera.StopShaking()
        End Sub

        Private Shared Function Nearby(kind As EntityKind?, position As Vector3, radius As Single, models As Model(), Optional except As Integer = 0) As List(Of EntityState)
            Dim result As New List(Of EntityState)
            For Each st In StandIn.AllStates()
                If kind.HasValue AndAlso st.Kind <> kind.Value Then Continue For
                If st.Handle = except Then Continue For
                If models IsNot Nothing AndAlso models.Length > 0 AndAlso Not Array.Exists(models, Function(m) m.Hash = st.ModelHash) Then Continue For
                If radius >= 0 AndAlso StandIn.WorldPosition(st).DistanceTo(position) > radius Then Continue For
                result.Add(st)
            Next
            Return result
        End Function

        Public Shared Function GetNearbyPeds(position As Vector3, radius As Single, ParamArray models As Model()) As Ped()
            Return Nearby(EntityKind.Ped, position, radius, models).ConvertAll(Function(s) New Ped(s.Handle)).ToArray()
        End Function

        Public Shared Function GetNearbyPeds(ped As Ped, radius As Single, ParamArray models As Model()) As Ped()
            Return Nearby(EntityKind.Ped, ped.Position, radius, models, ped.Handle).ConvertAll(Function(s) New Ped(s.Handle)).ToArray()
        End Function

        Public Shared Function GetNearbyVehicles(position As Vector3, radius As Single, ParamArray models As Model()) As Vehicle()
            Return Nearby(EntityKind.Vehicle, position, radius, models).ConvertAll(Function(s) New Vehicle(s.Handle)).ToArray()
        End Function

        Public Shared Function GetNearbyVehicles(ped As Ped, radius As Single, ParamArray models As Model()) As Vehicle()
            Dim v = ped.CurrentVehicle
            Return Nearby(EntityKind.Vehicle, ped.Position, radius, models, If(v Is Nothing, 0, v.Handle)).ConvertAll(Function(s) New Vehicle(s.Handle)).ToArray()
        End Function

        Public Shared Function GetNearbyProps(position As Vector3, radius As Single, ParamArray models As Model()) As Prop()
            Return Nearby(EntityKind.Prop, position, radius, models).ConvertAll(Function(s) New Prop(s.Handle)).ToArray()
        End Function

        Public Shared Function GetNearbyEntities(position As Vector3, radius As Single) As Entity()
            Return Nearby(Nothing, position, radius, Nothing).ConvertAll(Function(s) Entity.FromHandle(s.Handle)).ToArray()
        End Function

        Public Shared Function GetDistance(origin As Vector3, destination As Vector3) As Single
            Return origin.DistanceTo(destination)
        End Function

        Public Shared Function CreatePed(model As Model, position As Vector3) As Ped
            Return CreatePed(model, position, 0)
        End Function

        Public Shared Function CreatePed(model As Model, position As Vector3, heading As Single) As Ped
            If Not model.IsValid Then Return Nothing
            Model.Remember(model.Hash, EntityKind.Ped)
            Dim st = StandIn.NewEntity(EntityKind.Ped, model.Hash, position)
            st.Rotation = New Vector3(0, 0, heading)
            Return New Ped(st.Handle)
        End Function

        Public Shared Function CreateVehicle(model As Model, position As Vector3, Optional heading As Single = 0) As Vehicle
            If Not model.IsValid Then Return Nothing
            Model.Remember(model.Hash, EntityKind.Vehicle)
            Dim st = StandIn.NewEntity(EntityKind.Vehicle, model.Hash, position)
            st.Rotation = New Vector3(0, 0, heading)
            Return New Vehicle(st.Handle)
        End Function

        Public Shared Function CreateProp(model As Model, position As Vector3, dynamic As Boolean, placeOnGround As Boolean) As Prop
            Return CreateProp(model, position, Vector3.Zero, dynamic, placeOnGround)
        End Function

        Public Shared Function CreateProp(model As Model, position As Vector3, rotation As Vector3, dynamic As Boolean, placeOnGround As Boolean) As Prop
            If Not model.IsValid Then Return Nothing
            If placeOnGround Then position.Z = StandIn.GroundZ
            Model.Remember(model.Hash, EntityKind.Prop)
            Dim st = StandIn.NewEntity(EntityKind.Prop, model.Hash, position)
            st.Rotation = rotation
            st.Frozen = Not dynamic
            Return New Prop(st.Handle)
        End Function

        Public Shared Function CreateCamera(position As Vector3, rotation As Vector3, fov As Single) As Camera
            Return Camera.Create(position, rotation, fov)
        End Function

        Public Shared Property RenderingCamera As Camera
            Get
                Return _renderingCamera
            End Get
            Set(value As Camera)
                ' The library makes the camera active and switches script-camera rendering on or
                ' off. This setter only stores and logs the camera and leaves its IsActive
                ' unchanged.
                If value Is Nothing AndAlso _renderingCamera Is Nothing Then Return
                _renderingCamera = value
                StandIn.Log("camera", If(value Is Nothing, "gameplay", "render #" & value.Handle))
            End Set
        End Property

        ''' <summary>
        ''' The clock here is derived from StandIn.GameTime, starting at noon and running 30 times
        ''' faster: GameTime 120000 gives 3,600,000 ms, which is 13:00. The setter only logs, so a
        ''' time that is set is never read back, unlike the library, which sets the game clock.
        ''' </summary>
        Public Shared Property CurrentDayTime As TimeSpan
            Get
                Return TimeSpan.FromHours(12) + TimeSpan.FromMilliseconds((StandIn.GameTime * 30L) Mod 86400000L)
            End Get
            Set(value As TimeSpan)
                StandIn.Log("time", value.ToString())
            End Set
        End Property

        Public Shared Sub DrawLightWithRange(position As Vector3, color As Color, range As Single, intensity As Single)
            StandIn.Log("light", StandIn.Format(position) & " " & ColorText(color) & " range " & range & " intensity " & intensity)
        End Sub

        ''' <summary>
        ''' Only logs, and roundness, radius and fadeout are not used. The library draws the light
        ''' in the game.
        ''' </summary>
        Public Shared Sub DrawSpotLight(position As Vector3, direction As Vector3, color As Color, distance As Single, brightness As Single, roundness As Single, radius As Single, fadeout As Single)
            StandIn.Log("spotlight", StandIn.Format(position) & " dir " & StandIn.Format(direction) & " " & ColorText(color) & " distance " & distance & " brightness " & brightness)
        End Sub

        ''' <summary>
        ''' Only logs: no entity is harmed and cameraShake is ignored, whereas the library's
        ''' explosion damages nearby entities and shakes the camera.
        ''' </summary>
        Public Shared Sub AddExplosion(position As Vector3, type As ExplosionType, radius As Single, cameraShake As Single)
            StandIn.Log("explosion", StandIn.Format(position) & " " & type.ToString() & " radius " & radius)
        End Sub

        Friend Shared Function ColorText(c As Color) As String
            Return "rgba(" & c.R & "," & c.G & "," & c.B & "," & c.A & ")"
        End Function

        Public Shared Function Raycast(source As Vector3, target As Vector3, options As IntersectOptions) As RaycastResult
            Return Raycast(source, target, options, Nothing)
        End Function

        Public Shared Function Raycast(source As Vector3, target As Vector3, options As IntersectOptions, ignoreEntity As Entity) As RaycastResult
            Return RaycastResult.Cast(source, target, 0, options, ignoreEntity)
        End Function

        Public Shared Function Raycast(source As Vector3, direction As Vector3, maxDistance As Single, options As IntersectOptions) As RaycastResult
            Return Raycast(source, direction, maxDistance, options, Nothing)
        End Function

        Public Shared Function Raycast(source As Vector3, direction As Vector3, maxDistance As Single, options As IntersectOptions, ignoreEntity As Entity) As RaycastResult
            Return RaycastResult.Cast(source, source + Vector3.Normalize(direction) * maxDistance, 0, options, ignoreEntity)
        End Function

        Public Shared Function RaycastCapsule(source As Vector3, target As Vector3, radius As Single, options As IntersectOptions) As RaycastResult
            Return RaycastCapsule(source, target, radius, options, Nothing)
        End Function

        Public Shared Function RaycastCapsule(source As Vector3, target As Vector3, radius As Single, options As IntersectOptions, ignoreEntity As Entity) As RaycastResult
            Return RaycastResult.Cast(source, target, radius, options, ignoreEntity)
        End Function

        Public Shared Function RaycastCapsule(source As Vector3, direction As Vector3, maxDistance As Single, radius As Single, options As IntersectOptions, ignoreEntity As Entity) As RaycastResult
            Return RaycastResult.Cast(source, source + Vector3.Normalize(direction) * maxDistance, radius, options, ignoreEntity)
        End Function
    End Class

    ''' <summary>A ray (or capsule) against the entities' boxes and the flat ground.</summary>
    Public Structure RaycastResult
        Private _hit As Boolean
        Private _entity As Integer
        Private _coords As Vector3
        Private _normal As Vector3

        Public ReadOnly Property DitHitAnything As Boolean
            Get
                Return _hit
            End Get
        End Property

        Public ReadOnly Property DitHitEntity As Boolean
            Get
                Return _hit AndAlso _entity <> 0 AndAlso StandIn.GetState(_entity) IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HitEntity As Entity
            Get
                If _entity = 0 Then Return Nothing
                Return Entity.FromHandle(_entity)
            End Get
        End Property

        Public ReadOnly Property HitCoords As Vector3
            Get
                Return _coords
            End Get
        End Property

        Public ReadOnly Property SurfaceNormal As Vector3
            Get
                Return _normal
            End Get
        End Property

        Public ReadOnly Property Result As Integer
            Get
                Return If(_hit, 2, 0)
            End Get
        End Property

        ''' <summary>
        ''' The library tests against the game's collision geometry. Here the world is a flat plane
        ''' at StandIn.GroundZ plus one box per entity, built from its Dimensions with its rotation
        ''' ignored. A capsule is approximated by raising that plane and widening each box by
        ''' radius. The nearest hit is kept, and best starts at 2 so the first hit is always
        ''' accepted.
        ''' </summary>
        Friend Shared Function Cast(source As Vector3, target As Vector3, radius As Single, options As IntersectOptions, ignore As Entity) As RaycastResult
            Dim r As New RaycastResult()
            Dim dir As Vector3 = target - source
            Dim best As Single = 2.0F
            Dim flags As Integer = CInt(options)
            If (flags And 1) <> 0 AndAlso dir.Z <> 0 Then
                Dim t As Single = (StandIn.GroundZ + radius - source.Z) / dir.Z
                If t >= 0 AndAlso t <= 1 Then
                    best = t
                    r._hit = True
                    r._coords = source + dir * t
                    r._coords.Z = StandIn.GroundZ
                    r._normal = Vector3.WorldUp
                End If
            End If
            For Each st In StandIn.AllStates()
                If ignore IsNot Nothing AndAlso st.Handle = ignore.Handle Then Continue For
                If Not st.Collision AndAlso st.AttachedTo = 0 Then Continue For
                Dim want As Integer
                Select Case st.Kind
                    Case EntityKind.Ped : want = 4 Or 8
                    Case EntityKind.Vehicle : want = 2
                    Case Else : want = 16
                End Select
                If (flags And want) = 0 Then Continue For
                Dim c As Vector3 = StandIn.WorldPosition(st)
                Dim half As Vector3 = st.Dimensions * 0.5F + New Vector3(radius, radius, radius)
                Dim t As Single, n As Vector3
                If StandIn.RayBox(source, dir, c - half, c + half, t, n) AndAlso t < best Then
                    best = t
                    r._hit = True
                    r._entity = st.Handle
                    r._coords = source + dir * t
                    r._normal = n
                End If
            Next
            Return r
        End Function
    End Structure

    Public NotInheritable Class Camera
        Private Shared ReadOnly _cameras As New Dictionary(Of Integer, Camera)
        Private Shared _next As Integer = 100

        Friend Shared Sub Clear()
            _cameras.Clear()
        End Sub
        Private ReadOnly _handle As Integer
        Private _shaking As Boolean

        Public Property Position As Vector3
        Public Property Rotation As Vector3
        Public Property FieldOfView As Single

        Public Sub New(handle As Integer)
            _handle = handle
        End Sub

        Friend Shared Function Create(position As Vector3, rotation As Vector3, fov As Single) As Camera
            _next += 1
            Dim c As New Camera(_next) With {.Position = position, .Rotation = rotation, .FieldOfView = fov}
            _cameras(c.Handle) = c
            StandIn.Log("camera", "create #" & c.Handle & " at " & StandIn.Format(position))
            Return c
        End Function

        Public ReadOnly Property Handle As Integer
            Get
                Return _handle
            End Get
        End Property

        Public Function Exists() As Boolean
            Return _cameras.ContainsKey(_handle)
        End Function

        Public ReadOnly Property Direction As Vector3
            Get
                Return GameplayCamera.DirectionOf(Rotation)
            End Get
        End Property

        Public Property IsActive As Boolean

        Public Sub Destroy()
            If _cameras.Remove(_handle) Then StandIn.Log("camera", "destroy #" & _handle)
        End Sub

        ''' <summary>
        ''' Aims once at the entity's present position, while the library keeps the camera tracking
        ''' the entity until StopPointing, which does nothing here.
        ''' </summary>
        Public Sub PointAt(target As Entity, Optional offset As Vector3 = Nothing)
            If target IsNot Nothing Then PointAt(target.Position + offset)
        End Sub

        Public Sub PointAt(target As Vector3)
            Dim d As Vector3 = target - Position
            Dim flat As Single = New Vector3(d.X, d.Y, 0).Length()
            Rotation = New Vector3(CSng(System.Math.Atan2(d.Z, flat) * 180 / System.Math.PI), 0, d.ToHeading())
        End Sub

        Public Sub StopPointing()
        End Sub

        ''' <summary>
        ''' Moves the camera once to the offset point, while the library keeps it attached and
        ''' moving with the entity. Detach does nothing here.
        ''' </summary>
        Public Sub AttachTo(entity As Entity, offset As Vector3)
            If entity IsNot Nothing Then Position = entity.GetOffsetInWorldCoords(offset)
        End Sub

        Public Sub Detach()
        End Sub

        Public Sub Shake(type As CameraShake, amplitude As Single)
            _shaking = True
            StandIn.Log("shake", "camera #" & _handle & " " & type.ToString() & " " & amplitude)
        End Sub

        Public Sub StopShaking()
            _shaking = False
        End Sub

        Public ReadOnly Property IsShaking As Boolean
            Get
                Return _shaking
            End Get
        End Property

        Public Shared Operator =(a As Camera, b As Camera) As Boolean
            If a Is Nothing Then Return b Is Nothing
            Return b IsNot Nothing AndAlso a.Handle = b.Handle
        End Operator

        Public Shared Operator <>(a As Camera, b As Camera) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Camera AndAlso DirectCast(obj, Camera).Handle = _handle
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _handle
        End Function
    End Class

    ''' <summary>The game's own camera: behind the player's ped, turned by RelativeHeading/RelativePitch.</summary>
    Public NotInheritable Class GameplayCamera
        Private Sub New()
        End Sub

        Private Shared _shaking As Boolean
        Public Shared Property RelativeHeading As Single
        Public Shared Property RelativePitch As Single

        Public Shared ReadOnly Property Rotation As Vector3
            Get
                Dim p = Game.Player.Character
                Return New Vector3(RelativePitch, 0, p.Heading + RelativeHeading)
            End Get
        End Property

        Public Shared ReadOnly Property Direction As Vector3
            Get
                Return DirectionOf(Rotation)
            End Get
        End Property

        Friend Shared Function DirectionOf(rotation As Vector3) As Vector3
            Dim h As Double = rotation.Z * System.Math.PI / 180, p As Double = rotation.X * System.Math.PI / 180
            Return New Vector3(CSng(-System.Math.Sin(h) * System.Math.Cos(p)), CSng(System.Math.Cos(h) * System.Math.Cos(p)), CSng(System.Math.Sin(p)))
        End Function

        ''' <summary>
        ''' A fixed follow position 3.5 m back along Direction and 0.7 m up: a ped at (0,0,0) with
        ''' heading 0 and no relative turn gives Direction (0,1,0) and Position (0,-3.5,0.7). The
        ''' library reads the game's actual camera instead.
        ''' </summary>
        Public Shared ReadOnly Property Position As Vector3
            Get
                Dim p = Game.Player.Character
                Return p.Position - Direction * 3.5F + New Vector3(0, 0, 0.7F)
            End Get
        End Property

        ''' <summary>
        ''' Always 50 here, whereas the library returns the game camera's current field of view.
        ''' </summary>
        Public Shared ReadOnly Property FieldOfView As Single
            Get
                Return 50
            End Get
        End Property

        Public Shared Sub Shake(type As CameraShake, amplitude As Single)
            _shaking = True
            StandIn.Log("shake", "gameplay " & type.ToString() & " " & amplitude)
        End Sub

        Public Shared Sub StopShaking()
            _shaking = False
        End Sub

        Public Shared ReadOnly Property IsShaking As Boolean
            Get
                Return _shaking
            End Get
        End Property
    End Class

    Public NotInheritable Class Blip
        Private Class BlipData
            Public Position As Vector3
            Public Entity As Integer
            Public Sprite As Integer = 1
            Public Color As Integer
            Public Scale As Single = 1
            Public Name As String = ""
        End Class

        Private Shared ReadOnly _blips As New Dictionary(Of Integer, BlipData)
        Private Shared _next As Integer = 5000

        Friend Shared Sub Clear()
            _blips.Clear()
        End Sub
        Private ReadOnly _handle As Integer

        Public Sub New(handle As Integer)
            _handle = handle
        End Sub

        Friend Shared Function Create(position As Vector3, entity As Integer) As Blip
            _next += 1
            _blips(_next) = New BlipData With {.Position = position, .Entity = entity}
            StandIn.Log("blip", "create #" & _next & If(entity <> 0, " on " & StandIn.EntityLabel(entity), " at " & StandIn.Format(position)))
            Return New Blip(_next)
        End Function

        Private Function D() As BlipData
            Dim b As BlipData = Nothing
            If Not _blips.TryGetValue(_handle, b) Then b = New BlipData()
            Return b
        End Function

        Public ReadOnly Property Handle As Integer
            Get
                Return _handle
            End Get
        End Property

        Public Function Exists() As Boolean
            Return _blips.ContainsKey(_handle)
        End Function

        Public Sub Remove()
            If _blips.Remove(_handle) Then StandIn.Log("blip", "remove #" & _handle)
        End Sub

        Public Property Position As Vector3
            Get
                Dim b = D()
                If b.Entity <> 0 AndAlso StandIn.GetState(b.Entity) IsNot Nothing Then Return StandIn.WorldPosition(StandIn.GetState(b.Entity))
                Return b.Position
            End Get
            Set(value As Vector3)
                D().Position = value
            End Set
        End Property

        Public Property Sprite As BlipSprite
            Get
                Return CType(D().Sprite, BlipSprite)
            End Get
            Set(value As BlipSprite)
                D().Sprite = CInt(value)
                StandIn.Log("blip", "#" & _handle & " sprite " & value.ToString())
            End Set
        End Property

        Public Property Color As BlipColor
            Get
                Return CType(D().Color, BlipColor)
            End Get
            Set(value As BlipColor)
                D().Color = CInt(value)
                StandIn.Log("blip", "#" & _handle & " color " & value.ToString())
            End Set
        End Property

        Public Property Scale As Single
            Get
                Return D().Scale
            End Get
            Set(value As Single)
                D().Scale = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return D().Name
            End Get
            Set(value As String)
                D().Name = value
                StandIn.Log("blip", "#" & _handle & " name " & value)
            End Set
        End Property

        ''' <summary>
        ''' Only stored, so no GPS route is drawn, unlike in the library.
        ''' </summary>
        Public Property ShowRoute As Boolean
    End Class
End Namespace
