''' <summary>Calls of the form (String, Integer, Boolean): a help message.</summary>
Friend NotInheritable Class HelpMessages
    ''' <summary>
    ''' Shows the text as a help message with the given duration and sound flag, in the argument
    ''' order Show uses; the six fields after it copy this delegate at initialization.
    ''' </summary>
    Friend Shared irt As Action(Of String, Integer, Boolean) = Sub(t, d, s) GTA.UI.ShowHelpMessage(t, d, s)
    Friend Shared Display As Action(Of String, Integer, Boolean) = irt
    Friend Shared ShowFn As Action(Of String, Integer, Boolean) = irt
    Friend Shared ShowRoute As Action(Of String, Integer, Boolean) = irt
    Friend Shared DisplayAction As Action(Of String, Integer, Boolean) = irt
    Friend Shared ShowHandler As Action(Of String, Integer, Boolean) = irt
    Friend Shared Target01 As Action(Of String, Integer, Boolean) = irt

    ''' <summary>
    ''' Show, irv and Run with a slot only forward the three arguments unchanged.
    ''' </summary>
    Friend Shared Sub Show(text As String, duration As Integer, sound As Boolean, slot As Action(Of String, Integer, Boolean))
        slot(text, duration, sound)
    End Sub

    Friend Shared Sub irv(text As String, duration As Integer, sound As Boolean, slot As Action(Of String, Integer, Boolean))
        slot(text, duration, sound)
    End Sub

    Friend Shared Sub Run(text As String, duration As Integer, sound As Boolean, slot As Action(Of String, Integer, Boolean))
        slot(text, duration, sound)
    End Sub

    ''' <summary>
    ''' Without a slot, Show reads irt at call time, so a replaced irt reaches this overload but not
    ''' the copied fields.
    ''' </summary>
    Friend Shared Sub Show(text As String, duration As Integer, sound As Boolean)
        irt(text, duration, sound)
    End Sub
End Class
