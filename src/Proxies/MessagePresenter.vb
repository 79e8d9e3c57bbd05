''' <summary>Calls of the form (Object, String, Object, Boolean).</summary>
Friend NotInheritable Class MessagePresenter
    ''' <summary>
    ''' Casts the first argument to Incidents and passes the other three to SendRequest in order. An
    ''' argument of another type throws InvalidCastException, and Nothing throws
    ''' NullReferenceException at the call.
    ''' </summary>
    Friend Shared NotifyTarget As Action(Of Object, String, Object, Boolean) = Sub(a, b, c, d) DirectCast(a, Global.Menu.ScriptHost.Incidents).SendRequest(b, c, d)
    Friend Shared ShowTarget As Action(Of Object, String, Object, Boolean) = NotifyTarget
    Friend Shared kzk As Action(Of Object, String, Object, Boolean) = NotifyTarget
    Friend Shared ShowSlot As Action(Of Object, String, Object, Boolean) = NotifyTarget

    ''' <summary>
    ''' Show and kzm forward all four arguments unchanged to the given slot.
    ''' </summary>
    Friend Shared Sub Show(a As Object, b As String, c As Object, d As Boolean, slot As Action(Of Object, String, Object, Boolean))
        slot(a, b, c, d)
    End Sub

    Friend Shared Sub kzm(a As Object, b As String, c As Object, d As Boolean, slot As Action(Of Object, String, Object, Boolean))
        slot(a, b, c, d)
    End Sub
End Class
