''' <summary>Calls of the form (CameraShake, Single): GameplayCamera.Shake.</summary>
Friend NotInheritable Class CameraShaker
    ''' <summary>
    ''' This delegate is bound directly to the static Shake method, so its arguments reach Shake
    ''' without the Integer and Double conversions that CameraShake.jsz applies.
    ''' </summary>
    Friend Shared ShakeHandle As Action(Of GTA.CameraShake, Single) = AddressOf GTA.GameplayCamera.Shake

    Friend Shared Sub Shake(shakeType As GTA.CameraShake, amplitude As Single, slot As Action(Of GTA.CameraShake, Single))
        slot(shakeType, amplitude)
    End Sub
End Class
