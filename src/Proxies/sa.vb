''' <summary>Calls of the form (Integer, Entity, Integer, Double, Double, Boolean): stops a looped effect after a time, or with its owner.</summary>
Friend NotInheritable Class sa
    Friend Shared jtb As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean) = AddressOf Game.Animation.StopEffectLater

    Friend Shared Sub jtc(handle As Integer, entity As GTA.Entity, intervalMs As Integer, p4 As Double, p5 As Double, p6 As Boolean, slot As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean))
        slot(handle, entity, intervalMs, p4, p5, p6)
    End Sub
End Class
