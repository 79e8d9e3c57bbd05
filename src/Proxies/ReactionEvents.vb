''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class ReactionEvents
    ''' <summary>
    ''' Expects a GrabController, while Recovered expects the nested GrabController2, so passing the
    ''' wrong kind of object raises InvalidCastException.
    ''' </summary>
    Friend Shared Stopped As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).UpdateAnimation()
    Friend Shared Recovered As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabController2).ReleaseWithRagdoll()

    Friend Shared Sub Raise(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub
End Class
