''' <summary>Calls of the form (Integer, Entity, Integer, Double, Double, Boolean): the mod's tracker of a looped effect bound to an entity.</summary>
Friend NotInheritable Class EffectTracker
    Friend Shared TrackCall As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean) = AddressOf Global.Game.Animation.StopEffectLater

    Friend Shared Sub Track(handle As Integer, e As GTA.Entity, intervalMs As Integer, p4 As Double, p5 As Double, p6 As Boolean, slot As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean))
        slot(handle, e, intervalMs, p4, p5, p6)
    End Sub
End Class
