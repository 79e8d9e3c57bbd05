''' <summary>Calls of the form (GTA.RaycastResult) As Boolean.</summary>
Friend NotInheritable Class HitUtil
    ''' <summary>
    ''' CheckA reads DitHitAnything; the seven fields after it up to iyw copy it at type
    ''' initialization, so they must stay below it.
    ''' </summary>
    Friend Shared CheckA As Func(Of GTA.RaycastResult, Boolean) = Function(r) r.DitHitAnything
    ''' <summary>
    ''' _DidHit is private and reachable only through the no-argument DidHit, which hands the
    ''' delegate out; the two DidHit overloads are told apart by argument count.
    ''' </summary>
    Private Shared _DidHit As Func(Of GTA.RaycastResult, Boolean) = CheckA
    Friend Shared Function DidHit() As Func(Of GTA.RaycastResult, Boolean)
        Return _DidHit
    End Function
    Friend Shared DidHitAccessor As Func(Of GTA.RaycastResult, Boolean) = CheckA
    Friend Shared DidHitHandle As Func(Of GTA.RaycastResult, Boolean) = CheckA
    Friend Shared DidHitOp As Func(Of GTA.RaycastResult, Boolean) = CheckA
    Friend Shared HasHit As Func(Of GTA.RaycastResult, Boolean) = CheckA
    Friend Shared HitAnythingFn As Func(Of GTA.RaycastResult, Boolean) = CheckA
    Friend Shared iyw As Func(Of GTA.RaycastResult, Boolean) = CheckA
    ''' <summary>
    ''' CheckB reads DitHitEntity instead, and the four fields after it share it; this HitEntity is
    ''' a Boolean, unlike HitEntityFinder.HitEntity, which returns the entity.
    ''' </summary>
    Friend Shared CheckB As Func(Of GTA.RaycastResult, Boolean) = Function(r) r.DitHitEntity
    Friend Shared DidHitEntityHandle As Func(Of GTA.RaycastResult, Boolean) = CheckB
    Friend Shared HitEntity As Func(Of GTA.RaycastResult, Boolean) = CheckB
    Friend Shared HitEntityFn As Func(Of GTA.RaycastResult, Boolean) = CheckB
    Friend Shared iyx As Func(Of GTA.RaycastResult, Boolean) = CheckB

    ''' <summary>
    ''' The six two-argument functions only run the slot, so whether they test any hit or an entity
    ''' hit depends on the field passed; for example, Check(r, iyx) gives DitHitEntity.
    ''' </summary>
    Friend Shared Function Check(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, Boolean)) As Boolean
        Return slot(hit)
    End Function

    Friend Shared Function DidHit(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, Boolean)) As Boolean
        Return slot(hit)
    End Function

    Friend Shared Function GetFlag(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, Boolean)) As Boolean
        Return slot(hit)
    End Function

    Friend Shared Function Invoke(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, Boolean)) As Boolean
        Return slot(hit)
    End Function

    Friend Shared Function Test(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, Boolean)) As Boolean
        Return slot(hit)
    End Function

    Friend Shared Function iyy(hit As GTA.RaycastResult, slot As Func(Of GTA.RaycastResult, Boolean)) As Boolean
        Return slot(hit)
    End Function
End Class
