''' <summary>Calls of the form (Camera): sets World.RenderingCamera (Nothing gives the view back to the gameplay camera). ml and CleanupHelper are other names for this class.</summary>
Friend NotInheritable Class CameraRelease
    Friend Shared ixz As Action(Of GTA.Camera) = Sub(c As GTA.Camera) GTA.World.RenderingCamera = c
    Friend Shared ReleaseAccessor As Action(Of GTA.Camera) = ixz
    Friend Shared ReleaseHandler As Action(Of GTA.Camera) = ixz

    Friend Shared Sub iya(c As GTA.Camera, slot As Action(Of GTA.Camera))
        slot(c)
    End Sub

    Friend Shared Sub Release(c As GTA.Camera, slot As Action(Of GTA.Camera))
        slot(c)
    End Sub
End Class
