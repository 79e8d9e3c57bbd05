''' <summary>Calls of the form (Vehicle, VehicleWindow): Vehicle.SmashWindow.</summary>
Friend NotInheritable Class WindowActions
    ''' <summary>
    ''' Casts v to Vehicle before smashing window w; any other object throws InvalidCastException.
    ''' </summary>
    Friend Shared Action As Action(Of Object, GTA.VehicleWindow) = Sub(v As Object, w As GTA.VehicleWindow) DirectCast(v, GTA.Vehicle).SmashWindow(w)

    ''' <summary>
    ''' Forwards the vehicle and window to slot.
    ''' </summary>
    Friend Shared Sub Invoke(v As Object, w As GTA.VehicleWindow, slot As Action(Of Object, GTA.VehicleWindow))
        slot(v, w)
    End Sub
End Class
