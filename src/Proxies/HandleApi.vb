''' <summary>Calls of the form (Integer, Boolean): removes a looped particle effect by its handle.</summary>
Friend NotInheritable Class HandleApi
    Friend Shared ksl As Action(Of Integer, Boolean) = Sub(h As Integer, p1 As Boolean) Game.Animation.RemoveEffect(h, p1)

    Friend Shared Sub ksm(handle As Integer, p1 As Boolean, slot As Action(Of Integer, Boolean))
        slot(handle, p1)
    End Sub
End Class
