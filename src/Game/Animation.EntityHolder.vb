Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    Partial Module Animation
        ''' <summary>
        ''' Spawns a model entity lazily and holds it. The model is requested when the holder is built;
        ''' the first read of Status or HeldEntity in a frame goes one step further, so the entity appears once the
        ''' model has loaded (Status Success), or the holder gives up after maxAttempts steps (Failed).
        ''' The entity appears at position (world coordinates), with rotation; a ped with a
        ''' vehicle given in vehicle is put on seat.
        ''' </summary>
        Public Class EntityHolder
            Public Enum TEntType
                Props = 0
                Vehicles = 1
                Peds = 2
            End Enum

            Public Enum TStatus
                Pending = 0
                Success = 1
                Failed = 2
            End Enum

            Private ReadOnly _model As Model
            Private ReadOnly _type As TEntType
            Private ReadOnly _position As Vector3
            Private ReadOnly _rotation As Vector3
            Private ReadOnly _placeOnGround As Boolean
            Private ReadOnly _maxAttempts As Integer
            Private ReadOnly _vehicle As Object
            Private ReadOnly _seat As VehicleSeat
            Private _attempts As Integer
            Private _lastStepFrame As Integer = -1
            Private _status As TStatus = TStatus.Pending
            Private _entity As Entity

            Public Sub New(model As String, type As TEntType, position As Vector3, rotation As Vector3, placeOnGround As Boolean, Optional maxAttempts As Integer = 50, Optional vehicle As Object = Nothing, Optional seat As VehicleSeat = VehicleSeat.Driver)
                _model = New Model(model)
                _type = type
                _position = position
                _rotation = rotation
                _placeOnGround = placeOnGround
                _maxAttempts = maxAttempts
                _vehicle = vehicle
                _seat = seat
                If Not _model.IsInCdImage Then
                    _status = TStatus.Failed
                Else
                    _model.Request()
                End If
            End Sub

            ''' <summary>Pending while the model loads, Success once the entity is spawned, Failed otherwise.</summary>
            Public ReadOnly Property Status As TStatus
                Get
                    [Step]()
                    Return _status
                End Get
            End Property

            ''' <summary>The spawned entity (Nothing while it is pending or when spawning failed).</summary>
            Public ReadOnly Property HeldEntity As Entity
                Get
                    [Step]()
                    Return _entity
                End Get
            End Property

            Private Sub [Step]()
                If _status <> TStatus.Pending Then Return
                ' One step a frame, however often the holder is read.
                If GTA.Game.FrameCount = _lastStepFrame Then Return
                _lastStepFrame = GTA.Game.FrameCount
                If Not _model.IsLoaded Then
                    _attempts += 1
                    If _attempts > _maxAttempts Then
                        _status = TStatus.Failed
                    Else
                        _model.Request()
                    End If
                    Return
                End If
                Dim at As Vector3 = _position
                Select Case _type
                    Case TEntType.Props
                        _entity = World.CreateProp(_model, at, _rotation, True, _placeOnGround)
                    Case TEntType.Vehicles
                        _entity = World.CreateVehicle(_model, at, _rotation.Z)
                        If _entity IsNot Nothing AndAlso _placeOnGround Then CType(_entity, Vehicle).PlaceOnGround()
                    Case TEntType.Peds
                        If TypeOf _vehicle Is Vehicle AndAlso CType(_vehicle, Vehicle).Exists() Then
                            _entity = CType(_vehicle, Vehicle).CreatePedOnSeat(_seat, _model)
                        Else
                            _entity = World.CreatePed(_model, at, _rotation.Z)
                        End If
                End Select
                _model.MarkAsNoLongerNeeded()
                If _entity Is Nothing OrElse Not _entity.Exists() Then
                    _entity = Nothing
                    _status = TStatus.Failed
                Else
                    If _type = TEntType.Props Then _entity.Rotation = _rotation
                    _status = TStatus.Success
                End If
            End Sub

            ''' <summary>Lets the entity go: deletes it when delete is set, else hands it back to the game.</summary>
            Public Sub Release(delete As Boolean)
                If _status = TStatus.Pending Then _status = TStatus.Failed
                If _entity Is Nothing Then Return
                If _entity.Exists() Then
                    If delete Then
                        _entity.Delete()
                    Else
                        _entity.MarkAsNoLongerNeeded()
                    End If
                End If
                _entity = Nothing
            End Sub
        End Class
    End Module
End Namespace
