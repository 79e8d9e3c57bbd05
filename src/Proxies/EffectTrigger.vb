''' <summary>Calls of the form (Integer, String, GTA.Entity, String).</summary>
Friend NotInheritable Class EffectTrigger
    ''' <summary>
    ''' This lambda wraps PlaySoundFromEntity, so the four arguments arrive in exactly the order
    ''' Play hands them to its slot.
    ''' </summary>
    Friend Shared Op As Action(Of Integer, String, GTA.Entity, String) = Sub(i, n, e, s) Global.Game.Animation.PlaySoundFromEntity(i, n, e, s)

    Friend Shared Sub Play(soundId As Integer, sound As String, e As GTA.Entity, soundSet As String, slot As Action(Of Integer, String, GTA.Entity, String))
        slot(soundId, sound, e, soundSet)
    End Sub
End Class
