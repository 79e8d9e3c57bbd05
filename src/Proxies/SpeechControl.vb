''' <summary>Calls of the form (Ped, Double): a ped stops speaking or stops its scripted anim (also named wt).</summary>
Friend NotInheritable Class SpeechControl
    Friend Shared khf As Action(Of GTA.Ped, Double) = AddressOf Game.Animation.StopSpeech
    Friend Shared khe As Action(Of GTA.Ped, Double) = AddressOf Game.Animation.StopPedSecondaryTask

    Friend Shared Sub khg(ped As GTA.Ped, blend As Double, slot As Action(Of GTA.Ped, Double))
        slot(ped, blend)
    End Sub
End Class
