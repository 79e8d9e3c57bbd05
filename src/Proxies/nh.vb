''' <summary>Calls of the form (PedEffects, Integer, Integer, Integer): PedEffects.TryStartReaction(pedHandle, boneStart, boneEnd), the plug-in's bone-draw call.</summary>
Friend NotInheritable Class nh
    Friend Shared jcs As Func(Of Object, Integer, Integer, Integer, Boolean) = Function(g, p, a, b) DirectCast(g, Global.Menu.ScriptHost.Incidents.PedEffects).TryStartReaction(p, a, b)

    Friend Shared Function jcy(g As Object, pedHandle As Integer, boneStart As Integer, boneEnd As Integer, slot As Func(Of Object, Integer, Integer, Integer, Boolean)) As Boolean
        Return slot(g, pedHandle, boneStart, boneEnd)
    End Function
End Class
