''' <summary>Calls of the form (Boolean, Boolean) As Vector3: the camera direction.</summary>
Friend NotInheritable Class CameraHelper
    Friend Shared Direction As Func(Of Boolean, Boolean, GTA.Math.Vector3) = Function(a, b) Game.Animation.CameraDirection(a, b)

    Friend Shared Function GetDirection(a As Boolean, b As Boolean, slot As Func(Of Boolean, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(a, b)
    End Function

    Friend Shared Function GetDirection(a As Boolean, b As Boolean) As GTA.Math.Vector3
        Return Direction(a, b)
    End Function
End Class
