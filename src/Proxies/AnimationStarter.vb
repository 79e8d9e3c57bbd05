''' <summary>Calls of the form (Object, String, String).</summary>
Friend NotInheritable Class AnimationStarter
    ''' <summary>
    ''' Op casts to GTA.TaskInvoker and clears the animation named by dict and clip. Any other
    ''' object throws InvalidCastException.
    ''' </summary>
    Friend Shared Op As Action(Of Object, String, String) = Sub(t, d, c) DirectCast(t, GTA.TaskInvoker).ClearAnimation(d, c)

    Friend Shared Sub Start(tasks As Object, dict As String, clip As String, slot As Action(Of Object, String, String))
        slot(tasks, dict, clip)
    End Sub
End Class
