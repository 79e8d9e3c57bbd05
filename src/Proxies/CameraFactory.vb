''' <summary>Calls of the form (Vector3, Vector3, Single) As Camera: World.CreateCamera(position, rotation, fov). mk is another name for this class.</summary>
Friend NotInheritable Class CameraFactory
    Friend Shared ixx As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.Camera) = AddressOf GTA.World.CreateCamera
    Friend Shared CreateAccessor As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.Camera) = ixx

    Friend Shared Function ixy(position As GTA.Math.Vector3, rotation As GTA.Math.Vector3, fov As Single, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.Camera)) As GTA.Camera
        Return slot(position, rotation, fov)
    End Function

    Friend Shared Function Create(position As GTA.Math.Vector3, rotation As GTA.Math.Vector3, fov As Single, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.Camera)) As GTA.Camera
        Return slot(position, rotation, fov)
    End Function
End Class
