''' <summary>Calls of the form (Incidents, String, ByRef String, ByRef String): Incidents.SplitReply(text, first, second).</summary>
Friend NotInheritable Class ConfigReader
    ''' <summary>
    ''' Points at the private SplitReply below, so outside callers reach Incidents.SplitReply only
    ''' through this field or a delegate they supply.
    ''' </summary>
    Friend Shared PairTarget As PairReader = AddressOf SplitReply

    Friend Shared Sub ReadPair(o As Object, text As String, ByRef first As String, ByRef second As String, slot As PairReader)
        slot(o, text, first, second)
    End Sub

    Friend Delegate Sub PairReader(o As Object, text As String, ByRef first As String, ByRef second As String)

    ''' <summary>
    ''' first and second are passed on ByRef, so values SplitReply assigns flow back out through
    ''' ReadPair to its caller.
    ''' </summary>
    Private Shared Sub SplitReply(o As Object, text As String, ByRef first As String, ByRef second As String)
        DirectCast(o, Menu.ScriptHost.Incidents).SplitReply(text, first, second)
    End Sub
End Class
