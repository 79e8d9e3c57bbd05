''' <summary>Calls of the form (16 arguments) As Entity: the target finder.</summary>
Friend NotInheritable Class TargetHelper

    ''' <summary>
    ''' The sixteen parameters match Game.Animation.FindTarget in order. Names such as p10 to p16
    ''' are kept as they stand, and ignoredHandles is a list of entity handles.
    ''' </summary>
    Friend Delegate Function FindTargetSlot(source As GTA.Entity, radius As Double, peds As Boolean, vehicles As Boolean, props As Boolean, ignoredHandles As System.Collections.Generic.List(Of Integer), aliveOnly As Boolean, origin As GTA.Math.Vector3, direction As GTA.Math.Vector3, p10 As Boolean, p11 As Boolean, p12 As Boolean, maxDistance As Double, p14 As Boolean, bone As GTA.Bone, p16 As Boolean) As GTA.Entity

    ''' <summary>
    ''' Reassigning this shared field changes which finder every later FindTarget call uses.
    ''' </summary>
    Friend Shared Finder As FindTargetSlot = AddressOf Game.Animation.FindTarget

    ''' <summary>
    ''' Unlike the forwarders in the other classes, this takes no slot and always calls through
    ''' Finder, passing every argument unchanged.
    ''' </summary>
    Friend Shared Function FindTarget(source As GTA.Entity, radius As Double, peds As Boolean, vehicles As Boolean, props As Boolean, ignoredHandles As System.Collections.Generic.List(Of Integer), aliveOnly As Boolean, origin As GTA.Math.Vector3, direction As GTA.Math.Vector3, p10 As Boolean, p11 As Boolean, p12 As Boolean, maxDistance As Double, p14 As Boolean, bone As GTA.Bone, p16 As Boolean) As GTA.Entity
        Return Finder(source, radius, peds, vehicles, props, ignoredHandles, aliveOnly, origin, direction, p10, p11, p12, maxDistance, p14, bone, p16)
    End Function
End Class
