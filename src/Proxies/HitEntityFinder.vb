''' <summary>Calls of the form (GTA.RaycastResult) As GTA.Entity.</summary>
Friend NotInheritable Class HitEntityFinder
    ''' <summary>
    ''' Reads the entity the raycast struck; the five fields after it copy this delegate when the
    ''' type initializes, so they keep it even if Finder is reassigned later.
    ''' </summary>
    Friend Shared Finder As Func(Of GTA.RaycastResult, GTA.Entity) = Function(r) r.HitEntity
    Friend Shared GetEntityFn As Func(Of GTA.RaycastResult, GTA.Entity) = Finder
    Friend Shared GetHitEntityHandle As Func(Of GTA.RaycastResult, GTA.Entity) = Finder
    Friend Shared HitEntity As Func(Of GTA.RaycastResult, GTA.Entity) = Finder
    Friend Shared Op As Func(Of GTA.RaycastResult, GTA.Entity) = Finder
    Friend Shared jnb As Func(Of GTA.RaycastResult, GTA.Entity) = Finder

    ''' <summary>
    ''' All five functions here only run the given slot on the result; HitUtil's CheckB reads
    ''' whether the same result struck an entity and is the test that goes with this read.
    ''' </summary>
    Friend Shared Function Find(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, GTA.Entity)) As GTA.Entity
        Return slot(hit)
    End Function

    Friend Shared Function [Get](hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, GTA.Entity)) As GTA.Entity
        Return slot(hit)
    End Function

    Friend Shared Function GetEntity(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, GTA.Entity)) As GTA.Entity
        Return slot(hit)
    End Function

    Friend Shared Function GetHitEntity(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, GTA.Entity)) As GTA.Entity
        Return slot(hit)
    End Function

    Friend Shared Function jnc(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, GTA.Entity)) As GTA.Entity
        Return slot(hit)
    End Function
End Class
