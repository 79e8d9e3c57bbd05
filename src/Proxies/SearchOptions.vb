''' <summary>Calls of the form (Boolean, Boolean) As Vector3: the camera's direction, Game.Animation.CameraDirection (CameraHelper has the same slot).</summary>
Friend NotInheritable Class SearchOptions
    Friend Shared CreateHandler As Func(Of Boolean, Boolean, GTA.Math.Vector3) = Function(p1 As Boolean, p2 As Boolean) Game.Animation.CameraDirection(p1, p2)

    Friend Shared Function Create(p1 As Boolean, p2 As Boolean, slot As Func(Of Boolean, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(p1, p2)
    End Function
End Class
