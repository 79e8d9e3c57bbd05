''' <summary>Calls of the form (String).</summary>
Friend NotInheritable Class HelpMessenger
    ''' <summary>
    ''' Handler and ino show a help message, while inu, NotifyFn and ShowRoute post a notification,
    ''' so ShowRoute does not show a help message despite its name.
    ''' </summary>
    Friend Shared Handler As Action(Of String) = Sub(a) GTA.UI.ShowHelpMessage(a)
    Friend Shared inu As Action(Of String) = Sub(a) GTA.UI.Notify(a)
    Friend Shared ino As Action(Of String) = Handler
    Friend Shared NotifyFn As Action(Of String) = inu
    Friend Shared ShowRoute As Action(Of String) = inu

    Friend Shared Sub Notify(a As String, slot As Action(Of String))
        slot(a)
    End Sub

    Friend Shared Sub Show(a As String, slot As Action(Of String))
        slot(a)
    End Sub

    Friend Shared Sub inv(a As String, slot As Action(Of String))
        slot(a)
    End Sub
End Class
