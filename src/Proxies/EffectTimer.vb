''' <summary>Calls of the form (Integer, Entity, Integer, Double, Double, Boolean): Game.Animation.StopEffectLater, which ends a looped effect after a time (fading its alpha) or with its owner.</summary>
Friend NotInheritable Class EffectTimer
    Friend Shared Key As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean) = AddressOf Global.Game.Animation.StopEffectLater
    Friend Shared ScheduleSlot As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean) = Key
    Friend Shared ScheduleTarget As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean) = Key

    Friend Shared Sub Schedule(handle As Integer, owner As GTA.Entity, duration As Integer, startAlpha As Double, endAlpha As Double, stopWithOwner As Boolean, slot As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean))
        slot(handle, owner, duration, startAlpha, endAlpha, stopWithOwner)
    End Sub

    Friend Shared Sub Invoke(handle As Integer, owner As GTA.Entity, duration As Integer, startAlpha As Double, endAlpha As Double, stopWithOwner As Boolean, slot As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean))
        slot(handle, owner, duration, startAlpha, endAlpha, stopWithOwner)
    End Sub
End Class
