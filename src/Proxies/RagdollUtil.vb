''' <summary>Calls of the form (Ped, Integer, Boolean, Boolean).</summary>
Friend NotInheritable Class RagdollUtil
    Friend Shared kox As Action(Of GTA.Ped, Integer, Boolean, Boolean) = AddressOf Game.Animation.SetRagdollBlocking

    Friend Shared Sub koy(ped As GTA.Ped, ms As Integer, a As Boolean, b As Boolean, slot As Action(Of GTA.Ped, Integer, Boolean, Boolean))
        slot(ped, ms, a, b)
    End Sub
End Class
