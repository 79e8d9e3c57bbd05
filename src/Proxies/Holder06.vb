''' <summary>Calls of the form (Object): a preset's prop and clothing steps, loading a menu value, rebuilding a menu, and the overlay's steps.</summary>
Friend NotInheritable Class Holder06
    ''' <summary>
    ''' Slots 01 and 02 act on a ModEntry, 17 on an Element, 18 on a ScriptHost, and 03 to 05, 13
    ''' and 16 on an Incidents object; each DirectCasts first, so a mismatched object throws
    ''' InvalidCastException before the method is called.
    ''' </summary>
    Friend Shared Holder06Slot01 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu2.ModManager.ModEntry).DeleteProps()
    Friend Shared Holder06Slot02 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu2.ModManager.ModEntry).ApplyColors()
    Friend Shared Holder06Slot17 As Action(Of Object) = Sub(o As Object) DirectCast(o, PedTracking.PedSystem.Entity2.Element).LoadValue()
    Friend Shared Holder06Slot18 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu.ScriptHost).RebuildPages()
    Friend Shared Holder06Slot13 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).InitFlags()
    Friend Shared Holder06Slot16 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).InitCounters()
    Friend Shared Holder06Slot03 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).Refresh()
    Friend Shared Holder06Slot04 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).Sync()
    Friend Shared Holder06Slot05 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).UpdateMaxFlag()

    ''' <summary>
    ''' CallSlot, Invoke, Run and lmo only run the slot and return nothing, so the caller gets no
    ''' outcome back from the call itself.
    ''' </summary>
    Friend Shared Sub CallSlot(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Invoke(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Run(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub lmo(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub
End Class
