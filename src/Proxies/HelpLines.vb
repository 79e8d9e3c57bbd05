''' <summary>Calls of the form (String, Boolean, Boolean): an animation dictionary is requested ahead of use.</summary>
Friend NotInheritable Class HelpLines
    Friend Shared AddRoute As Action(Of String, Boolean, Boolean) = AddressOf Game.Animation.PreloadAnimDict

    Friend Shared Sub Add(dict As String, wait As Boolean, keep As Boolean, slot As Action(Of String, Boolean, Boolean))
        slot(dict, wait, keep)
    End Sub
End Class
