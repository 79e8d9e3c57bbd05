''' <summary>Calls of the form (StateBase, Entity, Vector3): StateBase.Restart.</summary>
Friend NotInheritable Class uj
    ''' <summary>
    ''' Casts s to StateBase before calling Restart(target, position); any other object throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared kaa As Action(Of Object, GTA.Entity, GTA.Math.Vector3) = Sub(s As Object, target As GTA.Entity, position As GTA.Math.Vector3) DirectCast(s, App.PedBehaviorScript.PedContext.StateBase).Restart(target, position)

    ''' <summary>
    ''' Forwards the state, target and position to slot.
    ''' </summary>
    Friend Shared Sub kah(s As Object, target As GTA.Entity, position As GTA.Math.Vector3, slot As Action(Of Object, GTA.Entity, GTA.Math.Vector3))
        slot(s, target, position)
    End Sub
End Class
