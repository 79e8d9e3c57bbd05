''' <summary>Calls of the form (String, Boolean, Boolean, Boolean, String, Integer): the mod's notification helper.</summary>
Friend NotInheritable Class Notifications
    ''' <summary>
    ''' Hands all six values in order to Game.Animation.Notify; b and c here are the values the
    ''' methods below call p2 and p3.
    ''' </summary>
    Friend Shared itv As Action(Of String, Boolean, Boolean, Boolean, String, Integer) = Sub(t As String, blink As Boolean, b As Boolean, c As Boolean, sender As String, icon As Integer) Global.Game.Animation.Notify(t, blink, b, c, sender, icon)
    ''' <summary>
    ''' ShowAction through Target02 copy itv, so each of them shows the same notification.
    ''' </summary>
    Friend Shared ShowAction As Action(Of String, Boolean, Boolean, Boolean, String, Integer) = itv
    Friend Shared ShowOp As Action(Of String, Boolean, Boolean, Boolean, String, Integer) = itv
    Friend Shared ShowTarget As Action(Of String, Boolean, Boolean, Boolean, String, Integer) = itv
    Friend Shared Target01 As Action(Of String, Boolean, Boolean, Boolean, String, Integer) = itv
    Friend Shared Target02 As Action(Of String, Boolean, Boolean, Boolean, String, Integer) = itv

    ''' <summary>
    ''' Run, Show and itw all pass text, blink, p2, p3, sender and icon to slot in that order;
    ''' swapping two arguments of the same type, such as text and sender or any two of the Booleans,
    ''' still compiles but changes the notification.
    ''' </summary>
    Friend Shared Sub Run(text As String, blink As Boolean, p2 As Boolean, p3 As Boolean, sender As String, icon As Integer, slot As Action(Of String, Boolean, Boolean, Boolean, String, Integer))
        slot(text, blink, p2, p3, sender, icon)
    End Sub

    Friend Shared Sub Show(text As String, blink As Boolean, p2 As Boolean, p3 As Boolean, sender As String, icon As Integer, slot As Action(Of String, Boolean, Boolean, Boolean, String, Integer))
        slot(text, blink, p2, p3, sender, icon)
    End Sub

    Friend Shared Sub itw(text As String, blink As Boolean, p2 As Boolean, p3 As Boolean, sender As String, icon As Integer, slot As Action(Of String, Boolean, Boolean, Boolean, String, Integer))
        slot(text, blink, p2, p3, sender, icon)
    End Sub
End Class
