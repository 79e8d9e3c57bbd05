''' <summary>Calls of the form (Object, GTA.Ped, Double, Double, Double, Double) As Boolean.</summary>
Friend NotInheritable Class AnimPhase
    Friend Shared Primary As Func(Of Object, GTA.Ped, Double, Double, Double, Double, Boolean) = Function(h, p, a, b, s, t) DirectCast(h, Global.Game.Animation.RagdollData).HoldPhase(p, a, b, s, t)

    ''' <summary>
    ''' Apply passes its six arguments to the slot in order. With Primary, they reach HoldPhase
    ''' unchanged, and HoldPhase's Boolean is returned.
    ''' </summary>
    Friend Shared Function Apply(handle As Object, ped As GTA.Ped, fromPhase As Double, toPhase As Double, stepSize As Double, tolerance As Double, slot As Func(Of Object, GTA.Ped, Double, Double, Double, Double, Boolean)) As Boolean
        Return slot(handle, ped, fromPhase, toPhase, stepSize, tolerance)
    End Function
End Class
