''' <summary>Calls of the form (Entity, String, String) As Double: the current time of an entity's anim clip.</summary>
Friend NotInheritable Class AnimTimeReader
    Friend Shared Reading As Func(Of GTA.Entity, String, String, Double) = AddressOf Game.Animation.GetAnimTime

    Friend Shared Function GetTime(e As GTA.Entity, dict As String, clip As String, slot As Func(Of GTA.Entity, String, String, Double)) As Double
        Return slot(e, dict, clip)
    End Function
End Class
