''' <summary>Calls of the form (Vehicle, Vector3, Double x5, Boolean, Boolean) As peds: Game.Animation.DamageVehicleAndEject, the struck vehicle dented and its occupants thrown out (returned).</summary>
Friend NotInheritable Class Holder33
    Friend Delegate Function VehicleBlast(vehicle As GTA.Vehicle, position As GTA.Math.Vector3, damage As Double, radius As Double, engineDamage As Double, scale As Double, bodyFraction As Double, ejectOccupants As Boolean, includeDriver As Boolean) As Object

    Friend Shared Holder33Slot01 As VehicleBlast = Function(v, p, d, r, e, s, b, ej, dr) Global.Game.Animation.DamageVehicleAndEject(v, p, d, r, e, s, b, ej, dr)

    Friend Shared Function ltg(vehicle As GTA.Vehicle, position As GTA.Math.Vector3, damage As Double, radius As Double, engineDamage As Double, scale As Double, bodyFraction As Double, ejectOccupants As Boolean, includeDriver As Boolean, slot As VehicleBlast) As Object
        Return slot(vehicle, position, damage, radius, engineDamage, scale, bodyFraction, ejectOccupants, includeDriver)
    End Function
End Class
