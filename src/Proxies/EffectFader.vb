''' <summary>Calls of the form (Integer, Entity, Integer, Double, Double, Boolean): a looped effect fades and is removed later.</summary>
Friend NotInheritable Class EffectFader
    Friend Shared FadeOutProxy As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean) = AddressOf Game.Animation.StopEffectLater

    Friend Shared Sub FadeOut(handle As Integer, owner As GTA.Entity, duration As Integer, startAlpha As Double, endAlpha As Double, stopWithOwner As Boolean, slot As Action(Of Integer, GTA.Entity, Integer, Double, Double, Boolean))
        slot(handle, owner, duration, startAlpha, endAlpha, stopWithOwner)
    End Sub
End Class
