''' <summary>Calls of the form (GrabController, Boolean, Boolean, Boolean, Boolean, Boolean): GrabController.ApplyFallReaction(blind, playTargetClip, ragdollTarget, silent, force). PedReset, PedStateHelper and TargetFlags are other names for this class.</summary>
Friend NotInheritable Class GrabRelease
    ''' <summary>
    ''' The flags reach ApplyFallReaction by position, so swapping two Boolean arguments at a call
    ''' site changes behaviour without any compile error; a g that is not a GrabController throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared ReleaseSlot As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean) = Sub(g As Object, blind As Boolean, playTargetClip As Boolean, ragdollTarget As Boolean, silent As Boolean, force As Boolean) DirectCast(g, Grabbing.GrabController).ApplyFallReaction(blind, playTargetClip, ragdollTarget, silent, force)
    ''' <summary>
    ''' Target, PrepareFn and Key copy ReleaseSlot's reference at initialization and do not follow
    ''' later reassignments of it.
    ''' </summary>
    Friend Shared Target As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean) = ReleaseSlot
    Friend Shared PrepareFn As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean) = ReleaseSlot
    Friend Shared Key As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean) = ReleaseSlot

    ''' <summary>
    ''' Release, Apply and Prepare forward the same six arguments to the slot given; Prepare does no
    ''' preparation of its own.
    ''' </summary>
    Friend Shared Sub Release(g As Object, blind As Boolean, playTargetClip As Boolean, ragdollTarget As Boolean, silent As Boolean, force As Boolean, slot As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(g, blind, playTargetClip, ragdollTarget, silent, force)
    End Sub

    Friend Shared Sub Apply(g As Object, blind As Boolean, playTargetClip As Boolean, ragdollTarget As Boolean, silent As Boolean, force As Boolean, slot As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(g, blind, playTargetClip, ragdollTarget, silent, force)
    End Sub

    Friend Shared Sub Prepare(g As Object, blind As Boolean, playTargetClip As Boolean, ragdollTarget As Boolean, silent As Boolean, force As Boolean, slot As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(g, blind, playTargetClip, ragdollTarget, silent, force)
    End Sub
End Class
