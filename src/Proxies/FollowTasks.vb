''' <summary>Calls of the form (Object, Entity, Boolean): the timer picks up a new target; a punch of the character hits an entity (heavy or not).</summary>
Friend NotInheritable Class FollowTasks
    ''' <summary>
    ''' The owner must be a BehaviorTimer for this delegate; Follow and FollowSource below share it.
    ''' </summary>
    Friend Shared AssignCall As Action(Of Object, GTA.Entity, Boolean) = Sub(o, t, k) DirectCast(o, App.PedBehaviorScript.PedContext.BehaviorTimer).pickup(t, k)
    Friend Shared Follow As Action(Of Object, GTA.Entity, Boolean) = AssignCall
    Friend Shared FollowSource As Action(Of Object, GTA.Entity, Boolean) = AssignCall
    ''' <summary>
    ''' The owner must be a PedContext here; StartProc, StartHandler, FollowSlot and Slot1 share
    ''' this delegate, not AssignCall, whatever FollowSlot's name suggests.
    ''' </summary>
    Friend Shared jhx As Action(Of Object, GTA.Entity, Boolean) = Sub(c, t, k) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyPunchHit(t, k)
    Friend Shared StartProc As Action(Of Object, GTA.Entity, Boolean) = jhx
    Friend Shared StartHandler As Action(Of Object, GTA.Entity, Boolean) = jhx
    Friend Shared FollowSlot As Action(Of Object, GTA.Entity, Boolean) = jhx
    Friend Shared Slot1 As Action(Of Object, GTA.Entity, Boolean) = jhx

    ''' <summary>
    ''' jhy, Start, Assign and Invoke forward identically; pairing an owner with a slot of the other
    ''' family fails at that slot's DirectCast with InvalidCastException.
    ''' </summary>
    Friend Shared Sub jhy(owner As Object, target As GTA.Entity, keep As Boolean, slot As Action(Of Object, GTA.Entity, Boolean))
        slot(owner, target, keep)
    End Sub

    Friend Shared Sub Start(owner As Object, target As GTA.Entity, keep As Boolean, slot As Action(Of Object, GTA.Entity, Boolean))
        slot(owner, target, keep)
    End Sub

    Friend Shared Sub Assign(owner As Object, target As GTA.Entity, keep As Boolean, slot As Action(Of Object, GTA.Entity, Boolean))
        slot(owner, target, keep)
    End Sub

    Friend Shared Sub Invoke(owner As Object, target As GTA.Entity, keep As Boolean, slot As Action(Of Object, GTA.Entity, Boolean))
        slot(owner, target, keep)
    End Sub
End Class
