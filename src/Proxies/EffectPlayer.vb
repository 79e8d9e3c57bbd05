''' <summary>Calls of the form (Entity, Entity, Integer): two entities that do not collide for a time; (Object, Entity, Vector3): a special-attack state restarted on a target.</summary>
Friend NotInheritable Class EffectPlayer
    ''' <summary>
    ''' Passes a, b and d to Game.Animation.NoCollisionFor, with d as the duration. Target, Token
    ''' and jsj are copies.
    ''' </summary>
    Friend Shared Effect As Action(Of GTA.Entity, GTA.Entity, Integer) = Sub(a, b, d) Global.Game.Animation.NoCollisionFor(a, b, d)
    Friend Shared Target As Action(Of GTA.Entity, GTA.Entity, Integer) = Effect
    Friend Shared Token As Action(Of GTA.Entity, GTA.Entity, Integer) = Effect
    Friend Shared jsj As Action(Of GTA.Entity, GTA.Entity, Integer) = Effect
    ''' <summary>
    ''' Casts s to StateBase and calls Restart with entity e and position p. PlayGround,
    ''' PlayGroundPunch, PlayStanding and PlayTakeDown all copy this delegate, so they behave the
    ''' same.
    ''' </summary>
    Friend Shared PlayDefault As Action(Of Object, GTA.Entity, GTA.Math.Vector3) = Sub(s, e, p) DirectCast(s, App.PedBehaviorScript.PedContext.StateBase).Restart(e, p)
    Friend Shared PlayGround As Action(Of Object, GTA.Entity, GTA.Math.Vector3) = PlayDefault
    Friend Shared PlayGroundPunch As Action(Of Object, GTA.Entity, GTA.Math.Vector3) = PlayDefault
    Friend Shared PlayStanding As Action(Of Object, GTA.Entity, GTA.Math.Vector3) = PlayDefault
    Friend Shared PlayTakeDown As Action(Of Object, GTA.Entity, GTA.Math.Vector3) = PlayDefault

    ''' <summary>
    ''' Invoke, Play and jsk each have two overloads. The compiler picks one by argument types: two
    ''' entities with an Integer, or an Object, an entity and a Vector3.
    ''' </summary>
    Friend Shared Sub Invoke(a As GTA.Entity, b As GTA.Entity, duration As Integer, slot As Action(Of GTA.Entity, GTA.Entity, Integer))
        slot(a, b, duration)
    End Sub

    Friend Shared Sub Play(a As GTA.Entity, b As GTA.Entity, duration As Integer, slot As Action(Of GTA.Entity, GTA.Entity, Integer))
        slot(a, b, duration)
    End Sub

    Friend Shared Sub jsk(a As GTA.Entity, b As GTA.Entity, duration As Integer, slot As Action(Of GTA.Entity, GTA.Entity, Integer))
        slot(a, b, duration)
    End Sub

    ''' <summary>
    ''' A state that is not a StateBase makes the slot throw InvalidCastException.
    ''' </summary>
    Friend Shared Sub Invoke(state As Object, e As GTA.Entity, position As GTA.Math.Vector3, slot As Action(Of Object, GTA.Entity, GTA.Math.Vector3))
        slot(state, e, position)
    End Sub

    Friend Shared Sub Play(state As Object, e As GTA.Entity, position As GTA.Math.Vector3, slot As Action(Of Object, GTA.Entity, GTA.Math.Vector3))
        slot(state, e, position)
    End Sub

    Friend Shared Sub jsk(state As Object, e As GTA.Entity, position As GTA.Math.Vector3, slot As Action(Of Object, GTA.Entity, GTA.Math.Vector3))
        slot(state, e, position)
    End Sub
End Class
