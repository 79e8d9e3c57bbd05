''' <summary>Calls of the form (String, Integer).</summary>
Friend NotInheritable Class Delayer
    ''' <summary>
    ''' Calls GTA.UI.ShowSubtitle with a as the text and b as the duration. jrr shares this
    ''' delegate, and Show and jrs both just invoke their slot.
    ''' </summary>
    Friend Shared ShowTarget As Action(Of String, Integer) = Sub(a, b) GTA.UI.ShowSubtitle(a, b)
    Friend Shared jrr As Action(Of String, Integer) = ShowTarget

    Friend Shared Sub Show(a As String, b As Integer, slot As Action(Of String, Integer))
        slot(a, b)
    End Sub

    Friend Shared Sub jrs(a As String, b As Integer, slot As Action(Of String, Integer))
        slot(a, b)
    End Sub
End Class
