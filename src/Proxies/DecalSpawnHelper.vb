''' <summary>Calls of the form (GTA.Math.Vector3, Single) As GTA.Entity().</summary>
Friend NotInheritable Class DecalSpawnHelper
    ''' <summary>
    ''' Wraps World.GetNearbyEntities. GetNearbyEntitiesHandle, Nearby and NearbyHandler copy this
    ''' delegate at type initialization, so they hold no live link to GetEntitiesFn.
    ''' </summary>
    Friend Shared GetEntitiesFn As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = Function(c, r) GTA.World.GetNearbyEntities(c, r)
    Friend Shared GetNearbyEntitiesHandle As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = GetEntitiesFn
    Friend Shared Nearby As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = GetEntitiesFn
    Friend Shared NearbyHandler As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = GetEntitiesFn

    ''' <summary>
    ''' GetEntities, GetNearbyEntities and Run differ only in name; each returns the slot's array
    ''' unchanged.
    ''' </summary>
    Friend Shared Function GetEntities(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Entity())) As GTA.Entity()
        Return slot(center, radius)
    End Function

    Friend Shared Function GetNearbyEntities(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Entity())) As GTA.Entity()
        Return slot(center, radius)
    End Function

    Friend Shared Function Run(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Entity())) As GTA.Entity()
        Return slot(center, radius)
    End Function
End Class
