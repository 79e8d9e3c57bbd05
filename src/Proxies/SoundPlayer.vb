''' <summary>Calls of the form (Integer, String, Entity, String): a game sound from an entity; (String, Vector3, ...): a sound file at a position.</summary>
Friend NotInheritable Class SoundPlayer
    ''' <summary>
    ''' Wraps PlaySoundFromEntity in a lambda; PlayHandler copies this delegate at initialization.
    ''' </summary>
    Friend Shared PlayFromEntityTarget As Action(Of Integer, String, GTA.Entity, String) = Sub(i, n, e, s) Global.Game.Animation.PlaySoundFromEntity(i, n, e, s)
    Friend Shared PlayHandler As Action(Of Integer, String, GTA.Entity, String) = PlayFromEntityTarget
    ''' <summary>
    ''' Takes the file path, position, looped, volume, range, ignoreDistance, fadeIn and duration,
    ''' in the same order as Run's parameters.
    ''' </summary>
    Friend Shared PlayAt As Action(Of String, GTA.Math.Vector3, Boolean, Double, Double, Boolean, Boolean, Double) = Sub(f, p, l, v, r, i, fi, d) Global.Game.Animation.PlaySoundFile(f, p, l, v, r, i, fi, d)

    ''' <summary>
    ''' Play and PlayFromEntity are identical forwarders of the entity-sound form.
    ''' </summary>
    Friend Shared Sub Play(soundId As Integer, sound As String, e As GTA.Entity, soundSet As String, slot As Action(Of Integer, String, GTA.Entity, String))
        slot(soundId, sound, e, soundSet)
    End Sub

    Friend Shared Sub PlayFromEntity(soundId As Integer, sound As String, e As GTA.Entity, soundSet As String, slot As Action(Of Integer, String, GTA.Entity, String))
        slot(soundId, sound, e, soundSet)
    End Sub

    ''' <summary>
    ''' Passes the eight file-sound arguments to the slot in the order they arrive; any slot of the
    ''' PlayAt shape fits.
    ''' </summary>
    Friend Shared Sub Run(path As String, position As GTA.Math.Vector3, looped As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double, slot As Action(Of String, GTA.Math.Vector3, Boolean, Double, Double, Boolean, Boolean, Double))
        slot(path, position, looped, volume, range, ignoreDistance, fadeIn, duration)
    End Sub
End Class
