''' <summary>Calls of the form (Vector3): collision is requested at a position before the player is placed there.</summary>
Friend NotInheritable Class PositionSaver
    Friend Shared SaveAction As Action(Of GTA.Math.Vector3) = AddressOf Game.Animation.LoadCollisionAt

    Friend Shared Sub Save(position As GTA.Math.Vector3, slot As Action(Of GTA.Math.Vector3))
        slot(position)
    End Sub
End Class
