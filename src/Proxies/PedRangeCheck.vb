''' <summary>Calls of the form (Entity, Double) As Boolean: Game.Animation.IsNearGround.</summary>
Friend NotInheritable Class PedRangeCheck
    ''' <summary>
    ''' AddressOf binds Game.Animation.IsNearGround directly, so its parameters must accept an
    ''' Entity and a Double. IsNear copies this delegate at initialization.
    ''' </summary>
    Friend Shared RangeOp As Func(Of GTA.Entity, Double, Boolean) = AddressOf Global.Game.Animation.IsNearGround
    Friend Shared IsNear As Func(Of GTA.Entity, Double, Boolean) = RangeOp

    ''' <summary>
    ''' IsInRange and Check both return slot(e, height) unchanged.
    ''' </summary>
    Friend Shared Function IsInRange(e As GTA.Entity, height As Double, slot As Func(Of GTA.Entity, Double, Boolean)) As Boolean
        Return slot(e, height)
    End Function

    Friend Shared Function Check(e As GTA.Entity, height As Double, slot As Func(Of GTA.Entity, Double, Boolean)) As Boolean
        Return slot(e, height)
    End Function
End Class
