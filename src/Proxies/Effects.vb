''' <summary>Calls of the form (Ped, String, Double): the mod's ambient speech of a ped.</summary>
Friend NotInheritable Class Effects
    Friend Shared koz As Action(Of GTA.Ped, String, Double) = AddressOf Global.Game.Animation.PlaySpeech

    Friend Shared Sub kpa(ped As GTA.Ped, text As String, p3 As Double, slot As Action(Of GTA.Ped, String, Double))
        slot(ped, text, p3)
    End Sub
End Class
