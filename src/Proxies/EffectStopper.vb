''' <summary>Calls of the form (br, Boolean, Integer): a sound file stops.</summary>
Friend NotInheritable Class EffectStopper
    ''' <summary>
    ''' The lambda casts its first argument with DirectCast, so anything but a Game.Animation.br
    ''' throws InvalidCastException before Stop runs. Fade and the millisecond count reach Stop as
    ''' given.
    ''' </summary>
    Friend Shared jwc As Action(Of Object, Boolean, Integer) = Sub(s, f, ms) DirectCast(s, Game.Animation.br).Stop(f, ms)
    Friend Shared StopHandler As Action(Of Object, Boolean, Integer) = jwc

    Friend Shared Sub jwe(sound As Object, fade As Boolean, fadeMs As Integer, slot As Action(Of Object, Boolean, Integer))
        slot(sound, fade, fadeMs)
    End Sub

    Friend Shared Sub [Stop](sound As Object, fade As Boolean, fadeMs As Integer, slot As Action(Of Object, Boolean, Integer))
        slot(sound, fade, fadeMs)
    End Sub
End Class
