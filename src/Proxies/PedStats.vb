''' <summary>Calls of the form (Ped) As Double: the share of its health a ped has left.</summary>
Friend NotInheritable Class PedStats
    Friend Shared GetFn As Func(Of GTA.Ped, Double) = Function(p) p.Health / System.Math.Max(1.0, CDbl(p.MaxHealth))

    Friend Shared Function [Get](ped As GTA.Ped, slot As Func(Of GTA.Ped, Double)) As Double
        Return slot(ped)
    End Function
End Class
