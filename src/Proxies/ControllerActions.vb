''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class ControllerActions
    ''' <summary>
    ''' Calls Release on a GrabController; any other argument fails the DirectCast.
    ''' </summary>
    Friend Shared CompleteTarget As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).Release()

    Friend Shared Sub Complete(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub
End Class
