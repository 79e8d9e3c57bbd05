''' <summary>Calls of the form (StateBase, Entity, TPainType): StateBase.ApplyPain.</summary>
Friend NotInheritable Class Holder25
    ''' <summary>
    ''' The state is cast to StateBase, and the entity and pain type are passed to ApplyPain
    ''' unchanged.
    ''' </summary>
    Friend Shared Holder25Slot01 As Action(Of Object, GTA.Entity, Game.Animation.TPainType) = Sub(s, e, pain) DirectCast(s, App.PedBehaviorScript.PedContext.StateBase).ApplyPain(e, pain)

    ''' <summary>
    ''' Invoke and Apply behave identically; each forwards its three arguments to the slot.
    ''' </summary>
    Friend Shared Sub Invoke(s As Object, e As GTA.Entity, pain As Game.Animation.TPainType, slot As Action(Of Object, GTA.Entity, Game.Animation.TPainType))
        slot(s, e, pain)
    End Sub

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Sub Apply(s As Object, e As GTA.Entity, pain As Game.Animation.TPainType, slot As Action(Of Object, GTA.Entity, Game.Animation.TPainType))
        slot(s, e, pain)
    End Sub
End Class
