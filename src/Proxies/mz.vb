''' <summary>Calls of the form (Camera, CameraShake, Single): Camera.Shake(type, amplitude).</summary>
Friend NotInheritable Class mz
    ''' <summary>
    ''' Passes the shake type and amplitude straight to Camera.Shake.
    ''' </summary>
    Friend Shared izw As Action(Of GTA.Camera, GTA.CameraShake, Single) = Sub(c As GTA.Camera, type As GTA.CameraShake, amplitude As Single) c.Shake(type, amplitude)

    ''' <summary>
    ''' Forwards all three arguments in order to the slot given.
    ''' </summary>
    Friend Shared Sub izx(c As GTA.Camera, type As GTA.CameraShake, amplitude As Single, slot As Action(Of GTA.Camera, GTA.CameraShake, Single))
        slot(c, type, amplitude)
    End Sub
End Class
