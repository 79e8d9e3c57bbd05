''' <summary>Calls of the form (Crowds, Ped) As CrowdController: the player character joins the crowd tracking.</summary>
Friend NotInheritable Class CrowdRegistry
    Friend Shared Registrar As Func(Of PedTracking.PedSystem.Crowds, GTA.Ped, Object) = Function(c, p) c.Register(p)

    Friend Shared Function Register(crowds As PedTracking.PedSystem.Crowds, ped As GTA.Ped, slot As Func(Of PedTracking.PedSystem.Crowds, GTA.Ped, Object)) As Object
        Return slot(crowds, ped)
    End Function
End Class
