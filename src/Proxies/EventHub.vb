''' <summary>Calls of the form (Object): a Sub() of the object given.</summary>
Friend NotInheritable Class EventHub
    ''' <summary>
    ''' Each field casts to a different type and calls its parameterless Sub, so the object passed
    ''' must match the chosen slot. None of these fields is an alias, because each one is its own
    ''' lambda.
    ''' </summary>
    Friend Shared RaiseFn As Action(Of Object) = Sub(o) DirectCast(o, Grabbing.GrabController).Reset()
    Friend Shared RecordTickRef As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.InteractionModes.InteractionController).RunInteraction()
    Friend Shared StartTarget As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.InteractionModes).getKicked()
    Friend Shared OwnerTickRef As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.InteractionModes).toggle()
    Friend Shared UpdateTarget As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.GroupSlot.SlotParticle).logic()
    Friend Shared kjt As Action(Of Object) = Sub(o) DirectCast(o, App.PedBehaviorScript.ConvoyMember).Run()
    Friend Shared DeferredSlot As Action(Of Object) = Sub(o) DirectCast(o, PedTracking.PedSystem).BuildGraph()

    ''' <summary>
    ''' Dispatch, Invoke, Raise and kju only call slot(o). Which Sub runs depends on the slot, and a
    ''' Nothing slot throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Dispatch(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Invoke(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Raise(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub kju(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub
End Class
