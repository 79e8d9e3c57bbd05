''' <summary>Calls of the form (PedBehaviorScript, ModEntry, Boolean, Integer): PedBehaviorScript.TryGrabEntity(entry, fadeScreen, grabForce). mi is another name for this class.</summary>
Friend NotInheritable Class ModeSwitcher
    ''' <summary>
    ''' This has the same body as ModeRunner.StartHandler but is a separate delegate, so reassigning
    ''' one leaves the other on TryGrabEntity. Arguments arrive as script, entry, fadeScreen,
    ''' grabForce.
    ''' </summary>
    Friend Shared ixp As Action(Of Object, Object, Boolean, Integer) = Sub(s As Object, entry As Object, fadeScreen As Boolean, grabForce As Integer) DirectCast(s, App.PedBehaviorScript).TryGrabEntity(DirectCast(entry, Menu2.ModManager.ModEntry), fadeScreen, grabForce)
    ''' <summary>
    ''' Copies ixp's reference during type initialisation, so it must stay below ixp.
    ''' </summary>
    Friend Shared SwitchAccessor As Action(Of Object, Object, Boolean, Integer) = ixp

    ''' <summary>
    ''' ixq and Switch are identical forwarders to the supplied slot.
    ''' </summary>
    Friend Shared Sub ixq(s As Object, entry As Object, fadeScreen As Boolean, grabForce As Integer, slot As Action(Of Object, Object, Boolean, Integer))
        slot(s, entry, fadeScreen, grabForce)
    End Sub

    Friend Shared Sub Switch(s As Object, entry As Object, fadeScreen As Boolean, grabForce As Integer, slot As Action(Of Object, Object, Boolean, Integer))
        slot(s, entry, fadeScreen, grabForce)
    End Sub
End Class
