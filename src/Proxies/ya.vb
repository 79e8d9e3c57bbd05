''' <summary>Calls of the form (Entity, String, String, Vector3, Vector3, Double, Double, Boolean, Integer, Entity, Double, Double, Boolean) As Integer: a looped particle effect.</summary>
Friend NotInheritable Class ya
    Friend Shared kln As Func(Of GTA.Entity, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Boolean, Integer, GTA.Entity, Double, Double, Boolean, Integer) = AddressOf Game.Animation.StartLoopedEffect

    Friend Shared Function klo(entity As GTA.Entity, effect As String, asset As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, alpha As Double, mirror As Boolean, duration As Integer, owner As GTA.Entity, startAlpha As Double, endAlpha As Double, stopWithOwner As Boolean, slot As Func(Of GTA.Entity, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Boolean, Integer, GTA.Entity, Double, Double, Boolean, Integer)) As Integer
        Return slot(entity, effect, asset, offset, rotation, scale, alpha, mirror, duration, owner, startAlpha, endAlpha, stopWithOwner)
    End Function
End Class
