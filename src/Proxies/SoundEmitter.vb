''' <summary>Calls of the form (Integer, String, Entity, String): plays a game sound from an entity under a sound id.</summary>
Friend NotInheritable Class SoundEmitter
    Friend Shared Play As Action(Of Integer, String, GTA.Entity, String) = AddressOf Game.Animation.PlaySoundFromEntity

    Friend Shared Sub Run(soundId As Integer, soundName As String, entity As GTA.Entity, soundSet As String, slot As Action(Of Integer, String, GTA.Entity, String))
        slot(soundId, soundName, entity, soundSet)
    End Sub
End Class
