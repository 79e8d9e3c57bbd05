''' <summary>Calls of the form (Vector3, streetType, Double, Double) As Vector3: the street node nearest to a point.</summary>
Friend NotInheritable Class StreetLocator
    Friend Shared NearestNode As Func(Of GTA.Math.Vector3, Game.Animation.streetType, Double, Double, GTA.Math.Vector3) = AddressOf Game.Animation.GetNearestStreetNode

    Friend Shared Function Find(position As GTA.Math.Vector3, type As Game.Animation.streetType, p3 As Double, p4 As Double, slot As Func(Of GTA.Math.Vector3, Game.Animation.streetType, Double, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(position, type, p3, p4)
    End Function
End Class
