''' <summary>Calls of the form (Entity, String, String, Vector3, Vector3, Double, Double, Boolean, Integer, Object, Double, Double, Boolean) As Integer: a looped particle effect on an entity, returning its handle.</summary>
Friend NotInheritable Class ParticleSpawner
    ''' <summary>
    ''' Matches StartLoopedEffect's parameters except that owner is Object, so callers can pass an
    ''' owner without typing it as GTA.Entity.
    ''' </summary>
    Friend Delegate Function LoopedFxStarter(entity As GTA.Entity, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, alpha As Double, p8 As Boolean, durationMs As Integer, owner As Object, p10 As Double, p11 As Double, p12 As Boolean) As Integer

    ''' <summary>
    ''' CType turns the Object owner back into GTA.Entity before the call; Nothing stays Nothing,
    ''' and a non-Entity object throws InvalidCastException. The effect handle is returned
    ''' unchanged.
    ''' </summary>
    Friend Shared Start As LoopedFxStarter = Function(entity As GTA.Entity, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, alpha As Double, p8 As Boolean, durationMs As Integer, owner As Object, p10 As Double, p11 As Double, p12 As Boolean) Game.Animation.StartLoopedEffect(entity, fxName, assetName, offset, rotation, scale, alpha, p8, durationMs, CType(owner, GTA.Entity), p10, p11, p12)
    ''' <summary>
    ''' Holds the same delegate instance as Start, copied when the class initializes.
    ''' </summary>
    Friend Shared SpawnSlot As LoopedFxStarter = Start

    ''' <summary>
    ''' Run and Invoke are identical pass-throughs to the given slot; neither falls back to Start
    ''' when slot is Nothing.
    ''' </summary>
    Friend Shared Function Run(entity As GTA.Entity, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, alpha As Double, p8 As Boolean, durationMs As Integer, owner As Object, p10 As Double, p11 As Double, p12 As Boolean, slot As LoopedFxStarter) As Integer
        Return slot(entity, fxName, assetName, offset, rotation, scale, alpha, p8, durationMs, owner, p10, p11, p12)
    End Function

    Friend Shared Function Invoke(entity As GTA.Entity, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, alpha As Double, p8 As Boolean, durationMs As Integer, owner As Object, p10 As Double, p11 As Double, p12 As Boolean, slot As LoopedFxStarter) As Integer
        Return slot(entity, fxName, assetName, offset, rotation, scale, alpha, p8, durationMs, owner, p10, p11, p12)
    End Function
End Class
