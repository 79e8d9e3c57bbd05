''' <summary>Calls of the form (Integer, String, Object, String).</summary>
Friend NotInheritable Class vj
    ''' <summary>
    ''' CType turns a c of Nothing into a Nothing Entity but throws for any non-Entity object.
    ''' </summary>
    Friend Shared kci As Action(Of Integer, String, Object, String) = Sub(a, b, c, d) Global.Game.Animation.PlaySoundFromEntity(a, b, CType(c, GTA.Entity), d)

    ''' <summary>
    ''' Forwards all four arguments in order to slot.
    ''' </summary>
    Friend Shared Sub kcj(a As Integer, b As String, c As Object, d As String, slot As Action(Of Integer, String, Object, String))
        slot(a, b, c, d)
    End Sub
End Class
