''' <summary>Calls of the form (Ped, Single) As Ped(): the peds near a ped.</summary>
Friend NotInheritable Class PedScanner
    Friend Shared ScanRef As Func(Of GTA.Ped, Single, GTA.Ped()) = Function(p, r) GTA.World.GetNearbyPeds(p, r)

    Friend Shared Function Scan(ped As GTA.Ped, radius As Single, slot As Func(Of GTA.Ped, Single, GTA.Ped())) As GTA.Ped()
        Return slot(ped, radius)
    End Function

    ''' <summary>The seven-argument form of the target finder's pre-scan (PBS.15): the peds near ped.</summary>
    Friend Shared Function Scan(ped As GTA.Ped, radius As Double, p3 As Boolean, p4 As Boolean, count As Integer, p6 As Double, p7 As Boolean) As GTA.Ped()
        Return ScanRef(ped, CSng(radius))
    End Function
End Class
