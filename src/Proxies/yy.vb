''' <summary>Calls of the form (br): the per-frame upkeep of a sound of the mod's sound player (br.Update).</summary>
Friend NotInheritable Class yy
    Friend Shared kqr As Action(Of Game.Animation.br) = Sub(sound As Game.Animation.br) sound.Update()

    Friend Shared Sub kqs(sound As Game.Animation.br, slot As Action(Of Game.Animation.br))
        slot(sound)
    End Sub
End Class
