''' <summary>Calls of the form (Crowds, Ped) As CrowdController: a spawned ped joins the crowds on one side (Crowds.Join).</summary>
Friend NotInheritable Class GroupAssigner
    ''' <summary>
    ''' Each of the three slots joins the ped with a different team type (AsFollower as ally,
    ''' AsGuard as killer, AsAttacker as enemy), and Join's result is returned as Object.
    ''' </summary>
    Friend Shared AsFollower As Func(Of PedTracking.PedSystem.Crowds, GTA.Ped, Object) = Function(crowds As PedTracking.PedSystem.Crowds, p As GTA.Ped) crowds.Join(p, PedTracking.PedSystem.Crowds.TTeamType.ally)
    Friend Shared AsGuard As Func(Of PedTracking.PedSystem.Crowds, GTA.Ped, Object) = Function(crowds As PedTracking.PedSystem.Crowds, p As GTA.Ped) crowds.Join(p, PedTracking.PedSystem.Crowds.TTeamType.killer)
    Friend Shared AsAttacker As Func(Of PedTracking.PedSystem.Crowds, GTA.Ped, Object) = Function(crowds As PedTracking.PedSystem.Crowds, p As GTA.Ped) crowds.Join(p, PedTracking.PedSystem.Crowds.TTeamType.enemy)

    ''' <summary>
    ''' Runs the chosen slot, so which team the ped lands on is fixed by the field the caller passes
    ''' in.
    ''' </summary>
    Friend Shared Function Assign(crowds As PedTracking.PedSystem.Crowds, p As GTA.Ped, slot As Func(Of PedTracking.PedSystem.Crowds, GTA.Ped, Object)) As Object
        Return slot(crowds, p)
    End Function
End Class
