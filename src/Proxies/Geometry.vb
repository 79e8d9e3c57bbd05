''' <summary>Calls of the form (Double, Double, Boolean) As Vector3: the mod's spawn point near the player.</summary>
Friend NotInheritable Class Geometry
    ''' <summary>
    ''' AddressOf binds Animation.RandomPointNearPlayer at initialization; the three arguments pass
    ''' in the order distance, spread, p3.
    ''' </summary>
    Friend Shared izu As Func(Of Double, Double, Boolean, GTA.Math.Vector3) = AddressOf Global.Game.Animation.RandomPointNearPlayer
    ''' <summary>
    ''' This and the four fields after it copy izu's reference during initialization, which needs
    ''' izu declared first.
    ''' </summary>
    Friend Shared OffsetToken As Func(Of Double, Double, Boolean, GTA.Math.Vector3) = izu
    Friend Shared PointAccessor As Func(Of Double, Double, Boolean, GTA.Math.Vector3) = izu
    Friend Shared PositionNearPlayerHandler As Func(Of Double, Double, Boolean, GTA.Math.Vector3) = izu
    Friend Shared RandomOffset As Func(Of Double, Double, Boolean, GTA.Math.Vector3) = izu
    Friend Shared RandomPointFn As Func(Of Double, Double, Boolean, GTA.Math.Vector3) = izu

    ''' <summary>
    ''' Invoke, Offset, PositionNearPlayer, RandomPoint, RandomPointAround and izv return the vector
    ''' from whichever slot the caller passes.
    ''' </summary>
    Friend Shared Function Invoke(distance As Double, spread As Double, p3 As Boolean, slot As Func(Of Double, Double, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(distance, spread, p3)
    End Function

    Friend Shared Function Offset(distance As Double, spread As Double, p3 As Boolean, slot As Func(Of Double, Double, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(distance, spread, p3)
    End Function

    Friend Shared Function PositionNearPlayer(distance As Double, spread As Double, p3 As Boolean, slot As Func(Of Double, Double, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(distance, spread, p3)
    End Function

    Friend Shared Function RandomPoint(distance As Double, spread As Double, p3 As Boolean, slot As Func(Of Double, Double, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(distance, spread, p3)
    End Function

    Friend Shared Function RandomPointAround(distance As Double, spread As Double, p3 As Boolean, slot As Func(Of Double, Double, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(distance, spread, p3)
    End Function

    Friend Shared Function izv(distance As Double, spread As Double, p3 As Boolean, slot As Func(Of Double, Double, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(distance, spread, p3)
    End Function

    ''' <summary>
    ''' Takes the same arguments as the slot-taking methods but reads izu at call time, so assigning
    ''' izu redirects this method while the five copies keep the earlier delegate.
    ''' </summary>
    Friend Shared Function RandomPointNearPlayer(distance As Double, spread As Double, p3 As Boolean) As GTA.Math.Vector3
        Return izu(distance, spread, p3)
    End Function
End Class
