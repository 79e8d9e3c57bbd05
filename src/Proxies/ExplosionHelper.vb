''' <summary>Calls of the form (Vector3, TExplosionType, Double, Double, Boolean, Boolean, Entity): an explosion at a point.</summary>
Friend NotInheritable Class ExplosionHelper
    ''' <summary>
    ''' Bound by AddressOf when the class's shared fields initialize; the slot takes its seven
    ''' arguments in the order position, type, radius, shake, audible, invisible, owner.
    ''' </summary>
    Friend Shared Spawn As Action(Of GTA.Math.Vector3, Game.Animation.TExplosionType, Double, Double, Boolean, Boolean, GTA.Entity) = AddressOf Game.Animation.AddExplosion
    ''' <summary>
    ''' Copies Spawn's reference at initialization, which works only because Spawn's initializer
    ''' runs first in textual order; reassigning Spawn later leaves this field unchanged.
    ''' </summary>
    Friend Shared AddExplosionHandler As Action(Of GTA.Math.Vector3, Game.Animation.TExplosionType, Double, Double, Boolean, Boolean, GTA.Entity) = Spawn

    ''' <summary>
    ''' Forwards to whichever delegate the caller passes, not to Spawn.
    ''' </summary>
    Friend Shared Sub Run(position As GTA.Math.Vector3, type As Game.Animation.TExplosionType, radius As Double, shake As Double, audible As Boolean, invisible As Boolean, owner As GTA.Entity, slot As Action(Of GTA.Math.Vector3, Game.Animation.TExplosionType, Double, Double, Boolean, Boolean, GTA.Entity))
        slot(position, type, radius, shake, audible, invisible, owner)
    End Sub

    ''' <summary>
    ''' Identical to Run; the slot argument picks the target, not this method's name.
    ''' </summary>
    Friend Shared Sub AddExplosion(position As GTA.Math.Vector3, type As Game.Animation.TExplosionType, radius As Double, shake As Double, audible As Boolean, invisible As Boolean, owner As GTA.Entity, slot As Action(Of GTA.Math.Vector3, Game.Animation.TExplosionType, Double, Double, Boolean, Boolean, GTA.Entity))
        slot(position, type, radius, shake, audible, invisible, owner)
    End Sub
End Class
