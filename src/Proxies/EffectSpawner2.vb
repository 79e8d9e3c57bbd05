''' <summary>Calls of the form (Entity, Integer, String, String, Vector3, Vector3, Double, Double): the mod's one-shot particle effect on a bone.</summary>
Friend NotInheritable Class EffectSpawner2
    ''' <summary>
    ''' kio is bound once, when the type initializes, to Game.Animation.StartEffectOnBone. The
    ''' fields below copy this delegate reference as their own initializers run in declaration
    ''' order, so they must stay declared after kio or they would hold Nothing.
    ''' </summary>
    Friend Shared kio As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = AddressOf Global.Game.Animation.StartEffectOnBone
    ''' <summary>
    ''' Each alias holds its own copy of the reference. Assigning a new delegate to kio later leaves
    ''' this field and the others still pointing at StartEffectOnBone, and replacing one alias
    ''' affects no other.
    ''' </summary>
    Friend Shared Key As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = kio
    Friend Shared Op As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = kio
    Friend Shared SpawnOnBoneHandler As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = kio
    Friend Shared SpawnOp As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = kio
    Friend Shared SpawnSlot As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = kio
    Friend Shared SpawnToken As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = kio
    Friend Shared Target As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = kio

    ''' <summary>
    ''' The eight arguments go to slot unchanged and in order. The effect that runs depends only on
    ''' the delegate passed in, not on which of these four identically bodied methods is called. A
    ''' slot of Nothing throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Invoke(e As GTA.Entity, boneId As Integer, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, p8 As Double, slot As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double))
        slot(e, boneId, fxName, assetName, offset, rotation, scale, p8)
    End Sub

    Friend Shared Sub Spawn(e As GTA.Entity, boneId As Integer, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, p8 As Double, slot As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double))
        slot(e, boneId, fxName, assetName, offset, rotation, scale, p8)
    End Sub

    Friend Shared Sub SpawnOnBone(e As GTA.Entity, boneId As Integer, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, p8 As Double, slot As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double))
        slot(e, boneId, fxName, assetName, offset, rotation, scale, p8)
    End Sub

    ''' <summary>
    ''' This is the same pass-through as Invoke, Spawn and SpawnOnBone, with the same argument
    ''' order.
    ''' </summary>
    Friend Shared Sub kip(e As GTA.Entity, boneId As Integer, fxName As String, assetName As String, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, scale As Double, p8 As Double, slot As Action(Of GTA.Entity, Integer, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double))
        slot(e, boneId, fxName, assetName, offset, rotation, scale, p8)
    End Sub
End Class
