''' <summary>Calls of the form (AttackState, Vector3, Entity): AttackState.UpdateMovement.</summary>
Friend NotInheritable Class StrikeRunner
    ''' <summary>
    ''' The state is typed as AttackState, so there is no cast and a wrong type is caught at compile
    ''' time.
    ''' </summary>
    Friend Shared StrikeOp As Action(Of App.PedBehaviorScript.AttackState, GTA.Math.Vector3, GTA.Entity) = Sub(s, destination, target) s.UpdateMovement(destination, target)

    ''' <summary>
    ''' Forwards the destination and target to the slot.
    ''' </summary>
    Friend Shared Sub Strike(s As App.PedBehaviorScript.AttackState, destination As GTA.Math.Vector3, target As GTA.Entity, slot As Action(Of App.PedBehaviorScript.AttackState, GTA.Math.Vector3, GTA.Entity))
        slot(s, destination, target)
    End Sub
End Class
