''' <summary>Calls of the form (Entity, Double, IntersectOptions, Double, Boolean) As Boolean: whether nothing lies within the distance below the entity (it is in the air); (Vector3, Vector3, IntersectOptions, Entity) As RaycastResult: a ray that skips an entity. Raycaster is the same name.</summary>
Friend NotInheritable Class RayCaster
    ''' <summary>
    ''' Every field from here to kcg is initialised from BlockedOp in declaration order; each keeps
    ''' the ProbeBelow delegate it copied even if BlockedOp is reassigned later, so a replacement
    ''' must be assigned to each field it should affect.
    ''' </summary>
    Friend Shared BlockedOp As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = AddressOf ProbeBelow
    Friend Shared ProbeBelowOp As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    Friend Shared CastCall As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    Friend Shared CastFn As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    Friend Shared CastHandler As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    Friend Shared CastOp As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    Friend Shared CastSlot As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    Friend Shared IsBlockedTarget As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    ''' <summary>
    ''' Private copy that is read only through the parameterless Probe function below, so callers
    ''' can fetch this delegate but not replace it.
    ''' </summary>
    Private Shared _Probe As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    ''' <summary>
    ''' Overloaded by the six-parameter Probe further down; a call with no arguments returns the
    ''' stored delegate rather than running it.
    ''' </summary>
    Friend Shared Function Probe() As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean)
        Return _Probe
    End Function
    Friend Shared ProbeFn As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    Friend Shared Probing As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    Friend Shared kcg As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean) = BlockedOp
    ''' <summary>
    ''' The lambda passes the ignore entity through to World.Raycast, so the ray skips that entity;
    ''' the four fields below copy this delegate and must stay declared after it, or they would copy
    ''' Nothing.
    ''' </summary>
    Private Shared _Cast As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = Function(a, b, o, i) GTA.World.Raycast(a, b, o, i)
    ''' <summary>
    ''' Overloads Cast: with no arguments it hands back the ray delegate, while the two Cast
    ''' functions with arguments run a slot.
    ''' </summary>
    Friend Shared Function Cast() As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult)
        Return _Cast
    End Function
    Friend Shared RaycastFn As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = _Cast
    Friend Shared Casting As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = _Cast
    Friend Shared IgnoringEntity As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = _Cast
    Friend Shared jaa As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = _Cast

    ''' <summary>
    ''' Cast, Invoke, IsBlocked, Probe and kch all forward the same five arguments to slot
    ''' unchanged; the answer depends only on which delegate the caller passes, and a Nothing slot
    ''' raises NullReferenceException.
    ''' </summary>
    Friend Shared Function Cast(e As GTA.Entity, distance As Double, options As GTA.IntersectOptions, radius As Double, entitiesOnly As Boolean, slot As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean)) As Boolean
        Return slot(e, distance, options, radius, entitiesOnly)
    End Function

    Friend Shared Function Invoke(e As GTA.Entity, distance As Double, options As GTA.IntersectOptions, radius As Double, entitiesOnly As Boolean, slot As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean)) As Boolean
        Return slot(e, distance, options, radius, entitiesOnly)
    End Function

    Friend Shared Function IsBlocked(e As GTA.Entity, distance As Double, options As GTA.IntersectOptions, radius As Double, entitiesOnly As Boolean, slot As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean)) As Boolean
        Return slot(e, distance, options, radius, entitiesOnly)
    End Function

    Friend Shared Function Probe(e As GTA.Entity, distance As Double, options As GTA.IntersectOptions, radius As Double, entitiesOnly As Boolean, slot As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean)) As Boolean
        Return slot(e, distance, options, radius, entitiesOnly)
    End Function

    Friend Shared Function kch(e As GTA.Entity, distance As Double, options As GTA.IntersectOptions, radius As Double, entitiesOnly As Boolean, slot As Func(Of GTA.Entity, Double, GTA.IntersectOptions, Double, Boolean, Boolean)) As Boolean
        Return slot(e, distance, options, radius, entitiesOnly)
    End Function

    ''' <summary>
    ''' Cast, Invoke and jab here take the ray form instead: source to target with one entity
    ''' ignored, returning the raycast result that slot produces.
    ''' </summary>
    Friend Shared Function Cast(source As GTA.Math.Vector3, target As GTA.Math.Vector3, options As GTA.IntersectOptions, ignore As GTA.Entity, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, options, ignore)
    End Function

    Friend Shared Function Invoke(source As GTA.Math.Vector3, target As GTA.Math.Vector3, options As GTA.IntersectOptions, ignore As GTA.Entity, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, options, ignore)
    End Function

    Friend Shared Function jab(source As GTA.Math.Vector3, target As GTA.Math.Vector3, options As GTA.IntersectOptions, ignore As GTA.Entity, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, options, ignore)
    End Function

    ''' <summary>
    ''' A capsule of the given radius from the entity down by distance, ignoring the entity itself; True
    ''' when it hits something (an entity only, when entitiesOnly is set).
    ''' </summary>
    Private Shared Function ProbeBelow(e As GTA.Entity, distance As Double, options As GTA.IntersectOptions, radius As Double, entitiesOnly As Boolean) As Boolean
        ' A missing or deleted entity gives False, the same value that a hit below the entity
        ' gives, so callers cannot tell the two cases apart.
        If e Is Nothing OrElse Not e.Exists() Then Return False
        Dim start As GTA.Math.Vector3 = e.Position
        ' The capsule runs straight down from the entity's position by distance and passes e as
        ' the entity to ignore, so the entity's own body never counts as a hit; for an entity at Z
        ' 10 with distance 2 and radius 0.3, it sweeps a 0.3-radius capsule from Z 10 down to Z 8.
        Dim hit As GTA.RaycastResult = GTA.World.RaycastCapsule(start, start - GTA.Math.Vector3.WorldUp * CSng(distance), CSng(radius), options, e)
        ' With entitiesOnly set, only hit entities matter, so world geometry below the entity
        ' still yields True.
        If entitiesOnly Then Return Not hit.DitHitEntity
        ' Otherwise the result is True only when the capsule hits nothing at all.
        Return Not hit.DitHitAnything
    End Function
End Class
