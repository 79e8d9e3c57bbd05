''' <summary>Calls of the form (Object, Boolean, Boolean, Boolean, Boolean, Boolean).</summary>
Friend NotInheritable Class Cleaner
    ''' <summary>
    ''' Forwards the five flags, in the order given, to ApplyFallReaction on a GrabController.
    ''' ControllerReset.Op has the same delegate type, so either field fits either class's
    ''' dispatcher.
    ''' </summary>
    Friend Shared Everything As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean) = Sub(o, a, b, c, d, e) DirectCast(o, Grabbing.GrabController).ApplyFallReaction(a, b, c, d, e)

    Friend Shared Sub Clear(o As Object, blind As Boolean, playTargetClip As Boolean, ragdollTarget As Boolean, silent As Boolean, force As Boolean, slot As Action(Of Object, Boolean, Boolean, Boolean, Boolean, Boolean))
        slot(o, blind, playTargetClip, ragdollTarget, silent, force)
    End Sub
End Class
