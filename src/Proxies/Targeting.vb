''' <summary>Calls of the form (Ped, Entity, Integer) As Boolean: HAS_ENTITY_CLEAR_LOS_TO_ENTITY(ped, entity, trace flags).</summary>
Friend NotInheritable Class Targeting
    Friend Shared DefaultKey As Func(Of GTA.Ped, GTA.Entity, Integer, Boolean) = Function(ped As GTA.Ped, target As GTA.Entity, flags As Integer) GTA.Native.[Function].Call(Of Boolean)(GTA.Native.Hash.HAS_ENTITY_CLEAR_LOS_TO_ENTITY, ped, target, flags)

    Friend Shared Function CanTarget(ped As GTA.Ped, target As GTA.Entity, flags As Integer, slot As Func(Of GTA.Ped, GTA.Entity, Integer, Boolean)) As Boolean
        Return slot(ped, target, flags)
    End Function
End Class
