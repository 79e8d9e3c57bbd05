''' <summary>Calls of the form (Object, GTA.Ped, Double, Double, Double, Double) As Boolean.</summary>
Friend NotInheritable Class AnimationTask
    ''' <summary>
    ''' Play forwards the ped and the four doubles, in their given order, to RagdollData.HoldPhase
    ''' and returns its Boolean unchanged. The handle must be a RagdollData.
    ''' </summary>
    Friend Shared Play As Func(Of Object, GTA.Ped, Double, Double, Double, Double, Boolean) = Function(h, p, a, b, s, t) DirectCast(h, Global.Game.Animation.RagdollData).HoldPhase(p, a, b, s, t)

    Friend Shared Function Invoke(handle As Object, ped As GTA.Ped, fromPhase As Double, toPhase As Double, stepSize As Double, tolerance As Double, slot As Func(Of Object, GTA.Ped, Double, Double, Double, Double, Boolean)) As Boolean
        Return slot(handle, ped, fromPhase, toPhase, stepSize, tolerance)
    End Function
End Class
