''' <summary>Calls of the form (Vector3, TExplosionType, Double, Double, Boolean, Boolean, Entity): an explosion (also named nc and BlastFactory).</summary>
Friend NotInheritable Class ExplosionMaker
    ''' <summary>
    ''' Read on each Explode call, so assigning another delegate here redirects every later Explode.
    ''' </summary>
    Friend Shared jac As Action(Of GTA.Math.Vector3, Game.Animation.TExplosionType, Double, Double, Boolean, Boolean, GTA.Entity) = AddressOf Game.Animation.AddExplosion

    ''' <summary>
    ''' damageScale and cameraShake travel in the third and fourth positions of the slot.
    ''' </summary>
    Friend Shared Sub jad(position As GTA.Math.Vector3, type As Game.Animation.TExplosionType, damageScale As Double, cameraShake As Double, audible As Boolean, invisible As Boolean, owner As GTA.Entity, slot As Action(Of GTA.Math.Vector3, Game.Animation.TExplosionType, Double, Double, Boolean, Boolean, GTA.Entity))
        slot(position, type, damageScale, cameraShake, audible, invisible, owner)
    End Sub

    ''' <summary>
    ''' Unlike jad, takes no slot and always uses whatever jac holds at the moment of the call.
    ''' </summary>
    Friend Shared Sub Explode(position As GTA.Math.Vector3, type As Game.Animation.TExplosionType, damageScale As Double, cameraShake As Double, audible As Boolean, invisible As Boolean, owner As GTA.Entity)
        jac(position, type, damageScale, cameraShake, audible, invisible, owner)
    End Sub
End Class
