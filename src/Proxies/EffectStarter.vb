''' <summary>Calls of the form (Integer, String, Entity, String): Game.Animation.PlaySoundFromEntity(soundId, sound, entity, soundSet) - the id is the one HandleRelease gives Phase2.</summary>
Friend NotInheritable Class EffectStarter
    Friend Shared Start As Action(Of Integer, String, GTA.Entity, String) = AddressOf Global.Game.Animation.PlaySoundFromEntity

    Friend Shared Sub Invoke(soundId As Integer, sound As String, entity As GTA.Entity, soundSet As String, slot As Action(Of Integer, String, GTA.Entity, String))
        slot(soundId, sound, entity, soundSet)
    End Sub
End Class
