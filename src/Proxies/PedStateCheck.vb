''' <summary>Calls of the form (Ped) As Boolean: Ped.IsInCombat.</summary>
Friend NotInheritable Class PedStateCheck
    Friend Shared CheckFunc As Func(Of GTA.Ped, Boolean) = Function(p As GTA.Ped) p.IsInCombat

    Friend Shared Function Check(p As GTA.Ped, slot As Func(Of GTA.Ped, Boolean)) As Boolean
        Return slot(p)
    End Function
End Class
