''' <summary>Calls of the form (Object, Entity): an entity handed to the object given.</summary>
Friend NotInheritable Class NativeCover
    ''' <summary>
    ''' InvokeFn and RunTarget hand the entity to GrabController.SetTargetEntity; the first argument
    ''' must be a GrabController or DirectCast throws.
    ''' </summary>
    Friend Shared InvokeFn As Action(Of Object, GTA.Entity) = Sub(o, e) DirectCast(o, Grabbing.GrabController).SetTargetEntity(e)
    Friend Shared RunTarget As Action(Of Object, GTA.Entity) = InvokeFn
    ''' <summary>
    ''' ivj, ivk and ivl cast the same Object parameter to different types (TaskInvoker, Camera,
    ''' PedContext), so each slot must be paired with an object of its own type.
    ''' </summary>
    Friend Shared ivj As Action(Of Object, GTA.Entity) = Sub(o, e) DirectCast(o, GTA.TaskInvoker).TurnTo(e)
    Friend Shared ivk As Action(Of Object, GTA.Entity) = Sub(o, e) DirectCast(o, GTA.Camera).PointAt(e)
    Friend Shared ivl As Action(Of Object, GTA.Entity) = Sub(o, e) DirectCast(o, App.PedBehaviorScript.PedContext).RegisterTarget(e)
    ''' <summary>
    ''' ivm, ApplyHandler and Attach copy ivl, so all three register the entity with a PedContext.
    ''' </summary>
    Friend Shared ivm As Action(Of Object, GTA.Entity) = ivl
    Friend Shared ApplyHandler As Action(Of Object, GTA.Entity) = ivl
    Friend Shared Attach As Action(Of Object, GTA.Entity) = ivl

    ''' <summary>
    ''' Apply, Invoke, Run and ivn differ only in name; each calls slot(o, e).
    ''' </summary>
    Friend Shared Sub Apply(o As Object, e As GTA.Entity, slot As Action(Of Object, GTA.Entity))
        slot(o, e)
    End Sub

    Friend Shared Sub Invoke(o As Object, e As GTA.Entity, slot As Action(Of Object, GTA.Entity))
        slot(o, e)
    End Sub

    Friend Shared Sub Run(o As Object, e As GTA.Entity, slot As Action(Of Object, GTA.Entity))
        slot(o, e)
    End Sub

    Friend Shared Sub ivn(o As Object, e As GTA.Entity, slot As Action(Of Object, GTA.Entity))
        slot(o, e)
    End Sub
End Class
