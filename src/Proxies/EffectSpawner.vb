''' <summary>Calls of the form (Entity, Integer, String, String, Vector3, Vector3, Double, Double, Integer, Object, Double, Double, Boolean) As Integer: the mod's looped particle effect on a bone.</summary>
Friend NotInheritable Class EffectSpawner
    ''' <summary>
    ''' Bound to Game.Animation.StartLoopedEffectOnBone, which returns an Integer. The seven fields
    ''' below copy this delegate when the class initializes. EffectFader.FadeOut takes an Integer
    ''' handle, and Delays.Target passes an Integer to RemoveEffect.
    ''' </summary>
    Friend Shared iyi As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer) = AddressOf Global.Game.Animation.StartLoopedEffectOnBone
    Friend Shared BoneEffectAccessor As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer) = iyi
    Friend Shared Key As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer) = iyi
    Friend Shared SpawnCall As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer) = iyi
    Friend Shared SpawnSlot As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer) = iyi
    Friend Shared SpawnTarget As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer) = iyi
    Friend Shared StartOnBoneProxy As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer) = iyi
    ''' <summary>
    ''' This Target is a separate static field from Delays.Target, Dispatcher.Target and
    ''' EffectPlayer.Target; each has its own delegate type.
    ''' </summary>
    Friend Shared Target As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer) = iyi

    ''' <summary>
    ''' All thirteen arguments are passed in the declared order. p10, p11 and p12 are forwarded
    ''' untouched, so their meaning comes from StartLoopedEffectOnBone.
    ''' </summary>
    Friend Shared Function Invoke(e As GTA.Entity, boneId As Integer, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, alpha As Double, durationMs As Integer, owner As GTA.Entity, p10 As Double, p11 As Double, p12 As Boolean, slot As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer)) As Integer
        Return slot(e, boneId, fxName, assetName, offset, rotation, scale, alpha, durationMs, owner, p10, p11, p12)
    End Function

    ''' <summary>
    ''' Spawn has the same body as Invoke. Some arguments share a type: e and owner are both Entity,
    ''' offset and rotation both Vector3, scale and alpha both Double. Swapping such a pair still
    ''' compiles but changes where or how the effect appears.
    ''' </summary>
    Friend Shared Function Spawn(e As GTA.Entity, boneId As Integer, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, alpha As Double, durationMs As Integer, owner As GTA.Entity, p10 As Double, p11 As Double, p12 As Boolean, slot As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer)) As Integer
        Return slot(e, boneId, fxName, assetName, offset, rotation, scale, alpha, durationMs, owner, p10, p11, p12)
    End Function

    ''' <summary>
    ''' StartOnBone is the same forwarder again. Whichever field is passed, the same effect call
    ''' runs, because every field in this class holds one delegate.
    ''' </summary>
    Friend Shared Function StartOnBone(e As GTA.Entity, boneId As Integer, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, alpha As Double, durationMs As Integer, owner As GTA.Entity, p10 As Double, p11 As Double, p12 As Boolean, slot As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer)) As Integer
        Return slot(e, boneId, fxName, assetName, offset, rotation, scale, alpha, durationMs, owner, p10, p11, p12)
    End Function

    ''' <summary>
    ''' iyj repeats the same forward with the same parameter list; choosing between the four
    ''' functions changes nothing at runtime.
    ''' </summary>
    Friend Shared Function iyj(e As GTA.Entity, boneId As Integer, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, alpha As Double, durationMs As Integer, owner As GTA.Entity, p10 As Double, p11 As Double, p12 As Boolean, slot As Func(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double, Integer, GTA.Entity, Double, Double, Boolean, Integer)) As Integer
        Return slot(e, boneId, fxName, assetName, offset, rotation, scale, alpha, durationMs, owner, p10, p11, p12)
    End Function
End Class
