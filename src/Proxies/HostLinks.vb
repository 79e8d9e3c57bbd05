''' <summary>Calls of the form (PedEffects, Integer, Integer, Integer): PedEffects.TryStartReaction(ped, boneStart, boneEnd), the bone-draw call of the plug-in.</summary>
Friend NotInheritable Class HostLinks
    Friend Shared LinkCall As Func(Of Object, Integer, Integer, Integer, Boolean) = Function(g As Object, p As Integer, a As Integer, b As Integer) DirectCast(g, Menu.ScriptHost.Incidents.PedEffects).TryStartReaction(p, a, b)

    Friend Shared Function Link(group As Object, ped As Integer, boneStart As Integer, boneEnd As Integer, slot As Func(Of Object, Integer, Integer, Integer, Boolean)) As Boolean
        Return slot(group, ped, boneStart, boneEnd)
    End Function
End Class
