' Part of the stand-in for the game's script host API (v2): GTA.Vehicle.
Imports System.Collections.Generic
Imports GTA.Math

Namespace GTA
    Public NotInheritable Class Vehicle
        Inherits Entity

        Public Sub New(handle As Integer)
            MyBase.New(handle)
        End Sub

        Public Function GetPedOnSeat(seat As VehicleSeat) As Ped
            For Each st In StandIn.AllStates()
                If st.Kind = EntityKind.Ped AndAlso st.VehicleHandle = Handle AndAlso st.Seat = CInt(seat) Then Return New Ped(st.Handle)
            Next
            Return Nothing
        End Function

        Public Function CreatePedOnSeat(seat As VehicleSeat, model As Model) As Ped
            If Not model.IsValid Then Return Nothing
            Dim p = World.CreatePed(model, Position)
            p.Task.WarpIntoVehicle(Me, seat)
            Return p
        End Function

        ''' <summary>
        ''' Always returns True and moves the vehicle onto the flat plane at StandIn.GroundZ with
        ''' pitch and roll zeroed, whereas the library reports whether the game could place it.
        ''' </summary>
        Public Function PlaceOnGround() As Boolean
            Dim st = S()
            st.Position = New Vector3(st.Position.X, st.Position.Y, StandIn.GroundZ + StandIn.GroundOffset(st))
            st.Rotation = New Vector3(0, 0, st.Rotation.Z)
            Return True
        End Function

        Public ReadOnly Property IsOnAllWheels As Boolean
            Get
                Return Not IsInAir
            End Get
        End Property

        Public ReadOnly Property Driver As Ped
            Get
                Return GetPedOnSeat(VehicleSeat.Driver)
            End Get
        End Property

        Public ReadOnly Property Occupants As Ped()
            Get
                Dim list As New List(Of Ped)
                For Each st In StandIn.AllStates()
                    If st.Kind = EntityKind.Ped AndAlso st.VehicleHandle = Handle Then list.Add(New Ped(st.Handle))
                Next
                list.Sort(Function(a, b) a.S().Seat.CompareTo(b.S().Seat))
                Return list.ToArray()
            End Get
        End Property

        Public ReadOnly Property Passengers As Ped()
            Get
                Return Array.FindAll(Occupants, Function(p) p.S().Seat <> CInt(VehicleSeat.Driver))
            End Get
        End Property

        Public Property Speed As Single
            Get
                Return Velocity.Length()
            End Get
            Set(value As Single)
                Velocity = ForwardVector * value
            End Set
        End Property

        Public Property EngineHealth As Single
            Get
                Return S().EngineHealth
            End Get
            Set(value As Single)
                S().EngineHealth = value
            End Set
        End Property

        Public Property BodyHealth As Single
            Get
                Return S().BodyHealth
            End Get
            Set(value As Single)
                S().BodyHealth = value
            End Set
        End Property

        Public Property PetrolTankHealth As Single
            Get
                Return S().PetrolTankHealth
            End Get
            Set(value As Single)
                S().PetrolTankHealth = value
            End Set
        End Property

        ''' <summary>
        ''' This only logs and the window stays intact, unlike in the library.
        ''' </summary>
        Public Sub SmashWindow(window As VehicleWindow)
            StandIn.Log("vehicle", StandIn.EntityLabel(Handle) & " window smashed " & window.ToString())
        End Sub

        ''' <summary>Breaks the door off: it becomes a loose prop beside the vehicle, as in the game.</summary>
        Public Sub BreakDoor(door As VehicleDoor)
            StandIn.Log("vehicle", StandIn.EntityLabel(Handle) & " door broken " & door.ToString())
            Dim side As Single = If(CInt(door) Mod 2 = 0, -1.2F, 1.2F)
            StandIn.NewEntity(EntityKind.Prop, Model.HashOf("prop_car_door_01"), GetOffsetInWorldCoords(New Vector3(side, 0.5F, 0)))
        End Sub

    End Class
End Namespace
