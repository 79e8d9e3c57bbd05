''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class JobRunner
    ''' <summary>
    ''' Each of the first three slots casts to GrabController and runs one step: the state machine,
    ''' play-and-reset, or release.
    ''' </summary>
    Friend Shared Prepare As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).RunStateMachine()
    Friend Shared Halt As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).PlayAndReset()
    Friend Shared ReleaseJob As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).Release()
    ''' <summary>
    ''' Unlike the slots above, this one expects a nested GrabController2 instance.
    ''' </summary>
    Friend Shared ReleaseHandle As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabController2).ShowPromptMessage()

    Friend Shared Sub Run(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub
End Class
