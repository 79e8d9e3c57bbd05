''' <summary>Calls of the form (Object, Integer, Integer, Integer) As Boolean.</summary>
Friend NotInheritable Class BoneLinks
    ''' <summary>
    ''' Both delegates share one signature but cast the first argument to different types.
    ''' LinkHandler expects a PedEntry and calls WriteRecord; AttachCall expects a PedEffects and
    ''' calls TryStartReaction. Passing the other kind throws InvalidCastException.
    ''' </summary>
    Friend Shared LinkHandler As Func(Of Object, Integer, Integer, Integer, Boolean) = Function(a, b, c, d) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects.PedEntry).WriteRecord(b, c, d)
    Friend Shared AttachCall As Func(Of Object, Integer, Integer, Integer, Boolean) = Function(a, b, c, d) DirectCast(a, Global.Menu.ScriptHost.Incidents.PedEffects).TryStartReaction(b, c, d)

    ''' <summary>
    ''' Attach and Link are identical; the slot argument alone decides which call runs.
    ''' </summary>
    Friend Shared Function Attach(a As Object, b As Integer, c As Integer, d As Integer, slot As Func(Of Object, Integer, Integer, Integer, Boolean)) As Boolean
        Return slot(a, b, c, d)
    End Function

    Friend Shared Function Link(a As Object, b As Integer, c As Integer, d As Integer, slot As Func(Of Object, Integer, Integer, Integer, Boolean)) As Boolean
        Return slot(a, b, c, d)
    End Function
End Class
