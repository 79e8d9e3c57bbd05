''' <summary>Calls of the form (Entity, String, String, Vector3, Vector3, Double, Double, Boolean, Integer, Object, Double, Double, Boolean) As Integer: the mod's looped particle effect on an entity.</summary>
Friend NotInheritable Class EntityEffects
    Friend Shared StartCall As Func(Of GTA.Entity, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Boolean, Integer, GTA.Entity, Double, Double, Boolean, Integer) = AddressOf Global.Game.Animation.StartLoopedEffect

    Friend Shared Function Start(e As GTA.Entity, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, alpha As Double, p8 As Boolean, durationMs As Integer, owner As GTA.Entity, p10 As Double, p11 As Double, p12 As Boolean, slot As Func(Of GTA.Entity, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Boolean, Integer, GTA.Entity, Double, Double, Boolean, Integer)) As Integer
        Return slot(e, fxName, assetName, offset, rotation, scale, alpha, p8, durationMs, owner, p10, p11, p12)
    End Function
End Class
