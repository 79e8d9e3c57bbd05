''' <summary>
''' Calls of the forms (Entity, 8 x Boolean): SET_ENTITY_PROOFS (bullet, fire, explosion, collision,
''' melee, two unnamed, drown); and (Entity): a ped's task and damage upkeep.
''' </summary>
Friend NotInheritable Class EntityFlags
    ' SET_ENTITY_PROOFS is native 0xFAEE099C6F890BB8.
    Friend Shared kni As Action(Of GTA.Entity, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = Sub(e As GTA.Entity, bullet As Boolean, fire As Boolean, explosion As Boolean, collision As Boolean, melee As Boolean, p6 As Boolean, p7 As Boolean, drown As Boolean) GTA.Native.[Function].Call(CType(&HFAEE099C6F890BB8UL, GTA.Native.Hash), e, bullet, fire, explosion, collision, melee, p6, p7, drown)

    ' A subject that gives up its target, or a ped about to get a new task, drops the tasks it has.
    Friend Shared Flag As Action(Of GTA.Entity) = Sub(e As GTA.Entity) DirectCast(e, GTA.Ped).Task.ClearAll()
    Friend Shared ApplyRef As Action(Of GTA.Entity) = Flag
    ' Run every tick on a bystander visiting the player (18.vb): no ClearAll there, which would stop its walk and animation each tick.
    Friend Shared ing As Action(Of GTA.Entity) = Sub(e As GTA.Entity) e.ClearLastWeaponDamage()
    ' Run every tick on a held entity: the hits it takes while held are not kept as its last damage.
    Friend Shared FlagSlot As Action(Of GTA.Entity) = Sub(e As GTA.Entity) e.ClearLastWeaponDamage()

    Friend Shared Sub knj(e As GTA.Entity, bullet As Boolean, fire As Boolean, explosion As Boolean, collision As Boolean, melee As Boolean, p6 As Boolean, p7 As Boolean, drown As Boolean, slot As Action(Of GTA.Entity, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(e, bullet, fire, explosion, collision, melee, p6, p7, drown)
    End Sub

    Friend Shared Sub Apply(e As GTA.Entity, slot As Action(Of GTA.Entity))
        slot(e)
    End Sub

    Friend Shared Sub Invoke(e As GTA.Entity, slot As Action(Of GTA.Entity))
        slot(e)
    End Sub

    Friend Shared Sub ini(e As GTA.Entity, slot As Action(Of GTA.Entity))
        slot(e)
    End Sub
End Class
