''' <summary>Calls of the form (Entity, Entity, Double) As Boolean: Game.Animation.IsTouching.</summary>
Friend NotInheritable Class ContactCheck
    Friend Shared TouchOp As Func(Of GTA.Entity, GTA.Entity, Double, Boolean) = AddressOf Global.Game.Animation.IsTouching

    Friend Shared Function IsTouching(a As GTA.Entity, b As GTA.Entity, margin As Double, slot As Func(Of GTA.Entity, GTA.Entity, Double, Boolean)) As Boolean
        Return slot(a, b, margin)
    End Function
End Class
