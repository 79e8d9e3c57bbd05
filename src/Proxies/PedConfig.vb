''' <summary>Calls of the form (GrabController, Boolean x5).</summary>
Friend NotInheritable Class PedConfig
    ''' <summary>
    ''' Casts to GrabController and hands the five flags to ApplyFallReaction in the same order, so
    ''' their positions must match that method's parameters.
    ''' </summary>
    Friend Shared ApplyProxy As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean) = Sub(g, a, b, c, d, e) DirectCast(g, Grabbing.GrabController).ApplyFallReaction(a, b, c, d, e)

    Friend Shared Sub Apply(grab As Object, a As Boolean, b As Boolean, c As Boolean, d As Boolean, e As Boolean, slot As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(grab, a, b, c, d, e)
    End Sub
End Class
