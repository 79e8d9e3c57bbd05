''' <summary>Calls of the form (Entity, Double, Boolean, Boolean, Boolean, List(Of Integer), Boolean, Vector3, Vector3, Boolean, Boolean, Boolean, Double, Boolean, Bone, Boolean) As Entity: Game.Animation.FindTarget (TargetHelper has the same slot).</summary>
Friend NotInheritable Class EntitySearch
    Friend Delegate Function EntityFinder(source As GTA.Entity, radius As Double, peds As Boolean, vehicles As Boolean, props As Boolean, ignoredHandles As System.Collections.Generic.List(Of Integer), aliveOnly As Boolean, origin As GTA.Math.Vector3, direction As GTA.Math.Vector3, p10 As Boolean, p11 As Boolean, p12 As Boolean, maxDistance As Double, p14 As Boolean, bone As GTA.Bone, p16 As Boolean) As GTA.Entity

    Friend Shared FindEntityHandler As EntityFinder = AddressOf Game.Animation.FindTarget

    Friend Shared Function FindEntity(source As GTA.Entity, radius As Double, peds As Boolean, vehicles As Boolean, props As Boolean, ignoredHandles As System.Collections.Generic.List(Of Integer), aliveOnly As Boolean, origin As GTA.Math.Vector3, direction As GTA.Math.Vector3, p10 As Boolean, p11 As Boolean, p12 As Boolean, maxDistance As Double, p14 As Boolean, bone As GTA.Bone, p16 As Boolean, slot As EntityFinder) As GTA.Entity
        Return slot(source, radius, peds, vehicles, props, ignoredHandles, aliveOnly, origin, direction, p10, p11, p12, maxDistance, p14, bone, p16)
    End Function
End Class
