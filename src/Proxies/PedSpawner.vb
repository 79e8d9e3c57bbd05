''' <summary>Calls of the form (Ped, Integer) As Boolean: Game.Animation.WaitForEntity(entity, timeoutMs), the freshly created ped waited for until it exists.</summary>
Friend NotInheritable Class PedSpawner
    Friend Shared WaitCall As Func(Of GTA.Ped, Integer, Boolean) = Function(p, ms) Global.Game.Animation.WaitForEntity(p, ms)

    Friend Shared Function WaitUntilReady(ped As GTA.Ped, timeoutMs As Integer, slot As Func(Of GTA.Ped, Integer, Boolean)) As Boolean
        Return slot(ped, timeoutMs)
    End Function

    Friend Shared Function WaitUntilReady(ped As GTA.Ped, timeoutMs As Integer) As Boolean
        Return WaitCall(ped, timeoutMs)
    End Function
End Class
