''' <summary>Calls of the form (PedBehaviorScript, ModEntry, Boolean, Integer): PedBehaviorScript.TryGrabEntity.</summary>
Friend NotInheritable Class ModeRunner
    ''' <summary>
    ''' Both objects are cast before TryGrabEntity runs, so a mismatched script or entry throws
    ''' InvalidCastException before any grab starts. fadeScreen and grabForce pass through
    ''' unchanged.
    ''' </summary>
    Friend Shared StartHandler As Action(Of Object, Object, Boolean, Integer) = Sub(script As Object, entry As Object, fadeScreen As Boolean, grabForce As Integer) DirectCast(script, App.PedBehaviorScript).TryGrabEntity(DirectCast(entry, Menu2.ModManager.ModEntry), fadeScreen, grabForce)

    ''' <summary>
    ''' Start adds no behaviour of its own; the slot decides the action.
    ''' </summary>
    Friend Shared Sub Start(script As Object, entry As Object, fadeScreen As Boolean, grabForce As Integer, slot As Action(Of Object, Object, Boolean, Integer))
        slot(script, entry, fadeScreen, grabForce)
    End Sub
End Class
