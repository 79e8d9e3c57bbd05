''' <summary>Calls of the form (Integer, String, GTA.Entity, String).</summary>
Friend NotInheritable Class EntitySound
    Friend Shared Handler As Action(Of Integer, String, GTA.Entity, String) = Sub(i, n, e, s) Global.Game.Animation.PlaySoundFromEntity(i, n, e, s)
    ''' <summary>
    ''' _Play copies Handler when the type initializes, so the argument-less Play() keeps returning
    ''' that first delegate even if Handler is reassigned later.
    ''' </summary>
    Private Shared _Play As Action(Of Integer, String, GTA.Entity, String) = Handler
    Friend Shared Function Play() As Action(Of Integer, String, GTA.Entity, String)
        Return _Play
    End Function

    ''' <summary>
    ''' Invoke and the five-argument Play overload only forward their arguments to slot in the same
    ''' order.
    ''' </summary>
    Friend Shared Sub Invoke(soundId As Integer, sound As String, e As GTA.Entity, soundSet As String, slot As Action(Of Integer, String, GTA.Entity, String))
        slot(soundId, sound, e, soundSet)
    End Sub

    Friend Shared Sub Play(soundId As Integer, sound As String, e As GTA.Entity, soundSet As String, slot As Action(Of Integer, String, GTA.Entity, String))
        slot(soundId, sound, e, soundSet)
    End Sub
End Class
