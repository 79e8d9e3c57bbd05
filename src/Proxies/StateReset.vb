''' <summary>Calls of the form (GrabController, Boolean, Boolean, Boolean, Boolean, Boolean): GrabController.ApplyFallReaction. wm is another name for it.</summary>
Friend NotInheritable Class StateReset
    Friend Shared kfs As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean) = Sub(grab As Object, blind As Boolean, playTargetClip As Boolean, ragdollTarget As Boolean, silent As Boolean, force As Boolean) DirectCast(grab, Grabbing.GrabController).ApplyFallReaction(blind, playTargetClip, ragdollTarget, silent, force)

    Friend Shared Sub kft(grab As Object, blind As Boolean, playTargetClip As Boolean, ragdollTarget As Boolean, silent As Boolean, force As Boolean, slot As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(grab, blind, playTargetClip, ragdollTarget, silent, force)
    End Sub
End Class
