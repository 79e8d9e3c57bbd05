''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class ActionDispatcher
    ''' <summary>
    ''' ResetCall calls ShowPromptMessage and CleanupCall calls ShowSecondaryPrompt. Both need a
    ''' GrabController2, or DirectCast throws.
    ''' </summary>
    Friend Shared ResetCall As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabController2).ShowPromptMessage()
    Friend Shared CleanupCall As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController.GrabController2).ShowSecondaryPrompt()

    Friend Shared Sub Run(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub
End Class
