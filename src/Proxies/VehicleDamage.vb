''' <summary>Calls of the form (Vehicle, Vector3, Double, Double, Double, Double, Double): deforms a vehicle at a world point.</summary>
Friend NotInheritable Class VehicleDamage
    ''' <summary>
    ''' p4, p5 and p6 are passed through untouched; their meaning lies in whatever method the
    ''' delegate targets.
    ''' </summary>
    Friend Delegate Sub VehicleDamager(vehicle As GTA.Vehicle, position As GTA.Math.Vector3, damage As Double, radius As Double, p4 As Double, p5 As Double, p6 As Double)

    ''' <summary>
    ''' Binds Game.Animation.DamageVehicle, so jwo and its copies call that method with all seven
    ''' arguments.
    ''' </summary>
    Friend Shared jwo As VehicleDamager = AddressOf Game.Animation.DamageVehicle
    ''' <summary>
    ''' ApplyOp and DamageHandler take jwo's value at type initialisation, so later reassigning jwo
    ''' does not update them.
    ''' </summary>
    Friend Shared ApplyOp As VehicleDamager = jwo
    Friend Shared DamageHandler As VehicleDamager = jwo

    ''' <summary>
    ''' Forwards every argument in order to slot.
    ''' </summary>
    Friend Shared Sub jwp(vehicle As GTA.Vehicle, position As GTA.Math.Vector3, damage As Double, radius As Double, p4 As Double, p5 As Double, p6 As Double, slot As VehicleDamager)
        slot(vehicle, position, damage, radius, p4, p5, p6)
    End Sub

    ''' <summary>
    ''' Has the same body as jwp.
    ''' </summary>
    Friend Shared Sub Apply(vehicle As GTA.Vehicle, position As GTA.Math.Vector3, damage As Double, radius As Double, p4 As Double, p5 As Double, p6 As Double, slot As VehicleDamager)
        slot(vehicle, position, damage, radius, p4, p5, p6)
    End Sub

    ''' <summary>
    ''' Has the same body as jwp and Apply.
    ''' </summary>
    Friend Shared Sub Damage(vehicle As GTA.Vehicle, position As GTA.Math.Vector3, damage As Double, radius As Double, p4 As Double, p5 As Double, p6 As Double, slot As VehicleDamager)
        slot(vehicle, position, damage, radius, p4, p5, p6)
    End Sub
End Class
