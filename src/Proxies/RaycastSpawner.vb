''' <summary>Calls of the form (GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity) As GTA.RaycastResult.</summary>
Friend NotInheritable Class RaycastSpawner
    ''' <summary>
    ''' A lambda rather than AddressOf, so the call to World.RaycastCapsule is resolved against the
    ''' five arguments inside it, including the entity to ignore; the five fields below copy this
    ''' delegate at type initialisation.
    ''' </summary>
    Friend Shared CapsuleFn As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = Function(a, b, r, o, i) GTA.World.RaycastCapsule(a, b, r, o, i)
    ''' <summary>
    ''' CastCapsuleHandle, CastOp, Casting, Op and jqs all hold the same delegate as CapsuleFn;
    ''' reassigning CapsuleFn later leaves each of them unchanged.
    ''' </summary>
    Friend Shared CastCapsuleHandle As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = CapsuleFn
    Friend Shared CastOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = CapsuleFn
    Friend Shared Casting As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = CapsuleFn
    Friend Shared Op As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = CapsuleFn
    Friend Shared jqs As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult) = CapsuleFn

    ''' <summary>
    ''' Capsule, Cast, CastCapsule and jqt are identical: each passes source, target, radius,
    ''' options and ignore to slot in that order and returns its result, so the cast depends only on
    ''' the delegate supplied.
    ''' </summary>
    Friend Shared Function Capsule(source As GTA.Math.Vector3, target As GTA.Math.Vector3, radius As Single, options As GTA.IntersectOptions, ignore As GTA.Entity, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, radius, options, ignore)
    End Function

    Friend Shared Function Cast(source As GTA.Math.Vector3, target As GTA.Math.Vector3, radius As Single, options As GTA.IntersectOptions, ignore As GTA.Entity, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, radius, options, ignore)
    End Function

    Friend Shared Function CastCapsule(source As GTA.Math.Vector3, target As GTA.Math.Vector3, radius As Single, options As GTA.IntersectOptions, ignore As GTA.Entity, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, radius, options, ignore)
    End Function

    ''' <summary>
    ''' As with the other three, a Nothing slot raises NullReferenceException rather than returning
    ''' an empty result.
    ''' </summary>
    Friend Shared Function jqt(source As GTA.Math.Vector3, target As GTA.Math.Vector3, radius As Single, options As GTA.IntersectOptions, ignore As GTA.Entity, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Single, GTA.IntersectOptions, GTA.Entity, GTA.RaycastResult)) As GTA.RaycastResult
        Return slot(source, target, radius, options, ignore)
    End Function
End Class
