''' <summary>Calls of the form (Entity, Boolean x8): the proofs of an entity.</summary>
Friend NotInheritable Class TaskHelper
    ''' <summary>
    ''' Despite its name, this field holds SetProofs, not a clearing call.
    ''' </summary>
    Friend Shared Clear As Action(Of GTA.Entity, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = AddressOf Game.Animation.SetProofs

    ''' <summary>
    ''' Passes the entity and eight flags in order (bullet, fire, explosion, collision, melee, p6,
    ''' p7, drown), so the argument order must match SetProofs.
    ''' </summary>
    Friend Shared Sub Invoke(e As GTA.Entity, bullet As Boolean, fire As Boolean, explosion As Boolean, collision As Boolean, melee As Boolean, p6 As Boolean, p7 As Boolean, drown As Boolean, slot As Action(Of GTA.Entity, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(e, bullet, fire, explosion, collision, melee, p6, p7, drown)
    End Sub
End Class
