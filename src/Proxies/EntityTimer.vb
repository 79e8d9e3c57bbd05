''' <summary>Calls of the form (Integer, Entity, Integer, Double, Double, Boolean): Game.Animation.StopEffectLater(handle, owner, duration, startAlpha, endAlpha, stopWithOwner).</summary>
Friend NotInheritable Class EntityTimer
    Friend Shared Target As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean) = AddressOf Global.Game.Animation.StopEffectLater

    Friend Shared Sub Schedule(handle As Integer, owner As GTA.Entity, duration As Integer, startAlpha As Double, endAlpha As Double, stopWithOwner As Boolean, slot As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean))
        slot(handle, owner, duration, startAlpha, endAlpha, stopWithOwner)
    End Sub
End Class
