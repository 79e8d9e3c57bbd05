''' <summary>Calls of the form (GrabController, Entity, Boolean, Boolean, Boolean, Boolean): GrabController.RefreshTargetState(target, keepInterrupted, skipRayCheck, checkAction, restart).</summary>
Friend NotInheritable Class Holder20
    ''' <summary>
    ''' The four Boolean flags are positional, so swapping two of them at a call site still compiles
    ''' but changes what RefreshTargetState is told; the first argument must be a GrabController.
    ''' </summary>
    Friend Shared Holder20Slot01 As Action(Of Object, GTA.Entity, Boolean, Boolean, Boolean, Boolean) = Sub(g As Object, e As GTA.Entity, keepInterrupted As Boolean, skipRayCheck As Boolean, checkAction As Boolean, restart As Boolean) DirectCast(g, Grabbing.GrabController).RefreshTargetState(e, keepInterrupted, skipRayCheck, checkAction, restart)

    ''' <summary>
    ''' Invoke forwards all six arguments to the slot unchanged.
    ''' </summary>
    Friend Shared Sub Invoke(g As Object, e As GTA.Entity, keepInterrupted As Boolean, skipRayCheck As Boolean, checkAction As Boolean, restart As Boolean, slot As Action(Of Object, GTA.Entity, Boolean, Boolean, Boolean, Boolean))
        slot(g, e, keepInterrupted, skipRayCheck, checkAction, restart)
    End Sub
End Class
