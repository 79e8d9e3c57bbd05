''' <summary>Calls of the form (br): the per-frame upkeep of a sound slot of the mod's sound player (Game.Animation.UpdateSound).</summary>
Friend NotInheritable Class yy
    Friend Shared kqr As Action(Of Game.Animation.br) = AddressOf Game.Animation.UpdateSound

    Friend Shared Sub kqs(sound As Game.Animation.br, slot As Action(Of Game.Animation.br))
        slot(sound)
    End Sub
End Class
