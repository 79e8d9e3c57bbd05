''' <summary>Calls of the form (Vector3, Single) As Entity(): the peds (or, for FindOp, all entities) near a point; a Ped() result stays a Ped() array.</summary>
Friend NotInheritable Class NearbyPedFinder
    ''' <summary>
    ''' GetNearbyPeds returns a Ped() that is stored as Entity() through array covariance; at run
    ''' time the array is still a Ped(), so writing an Entity that is not a Ped into it throws
    ''' ArrayTypeMismatchException.
    ''' </summary>
    Friend Shared FindFn As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = Function(c, r) GTA.World.GetNearbyPeds(c, r)
    ''' <summary>
    ''' FindRef through imj copy FindFn, so they search for peds only.
    ''' </summary>
    Friend Shared FindRef As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = FindFn
    Friend Shared GetNearbyPedsHandler As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = FindFn
    Friend Shared GetPedsFn As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = FindFn
    Friend Shared Slot As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = FindFn
    Friend Shared imj As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = FindFn
    ''' <summary>
    ''' FindOp alone calls GetNearbyEntities, so its result can hold entities of any kind, not only
    ''' peds.
    ''' </summary>
    Friend Shared FindOp As Func(Of GTA.Math.Vector3, Single, GTA.Entity()) = Function(c, r) GTA.World.GetNearbyEntities(c, r)

    ''' <summary>
    ''' Find, GetNearbyPeds, GetPeds, Invoke and imk each return slot(center, radius); whether peds
    ''' or all entities come back depends on the slot given (FindFn or FindOp), not on the method's
    ''' name.
    ''' </summary>
    Friend Shared Function Find(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Entity())) As GTA.Entity()
        Return slot(center, radius)
    End Function

    Friend Shared Function GetNearbyPeds(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Entity())) As GTA.Entity()
        Return slot(center, radius)
    End Function

    Friend Shared Function GetPeds(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Entity())) As GTA.Entity()
        Return slot(center, radius)
    End Function

    Friend Shared Function Invoke(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Entity())) As GTA.Entity()
        Return slot(center, radius)
    End Function

    Friend Shared Function imk(center As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Entity())) As GTA.Entity()
        Return slot(center, radius)
    End Function
End Class
