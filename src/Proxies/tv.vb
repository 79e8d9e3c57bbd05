''' <summary>Calls of the form (Camera): Camera.StopPointing.</summary>
Friend NotInheritable Class tv
    Friend Shared jyf As Action(Of GTA.Camera) = Sub(c As GTA.Camera) c.StopPointing()

    Friend Shared Sub jyv(c As GTA.Camera, slot As Action(Of GTA.Camera))
        slot(c)
    End Sub
End Class
