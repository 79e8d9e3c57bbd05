''' <summary>Calls of the form (Object): per-tick and clean-up steps of the dismemberment records.</summary>
Friend NotInheritable Class Holder40
    ''' <summary>
    ''' Slot03 is written first so that Slot04, written last, can copy its delegate; the slot
    ''' numbers do not follow the order of initialization.
    ''' </summary>
    Friend Shared Holder40Slot03 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu.ScriptHost.Incidents.PedEffects.BodyHit).AttachToBone()
    ''' <summary>
    ''' Slot01 and Slot03 both expect a BodyHit.
    ''' </summary>
    Friend Shared Holder40Slot01 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu.ScriptHost.Incidents.PedEffects.BodyHit).RunStateMachine()
    ''' <summary>
    ''' Slot02 expects a PedEntry, not a BodyHit.
    ''' </summary>
    Friend Shared Holder40Slot02 As Action(Of Object) = Sub(o As Object) DirectCast(o, Menu.ScriptHost.Incidents.PedEffects.PedEntry).remove()
    Friend Shared Holder40Slot04 As Action(Of Object) = Holder40Slot03

    ''' <summary>
    ''' Invoke, Run and lua are identical: each runs the given slot on the object.
    ''' </summary>
    Friend Shared Sub Invoke(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Sub Run(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Sub lua(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub
End Class
