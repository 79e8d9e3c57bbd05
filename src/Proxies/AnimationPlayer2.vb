''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class AnimationPlayer2
    ''' <summary>
    ''' ReleaseHandler takes a ped and clears its tasks through the Task property. CType throws
    ''' InvalidCastException if the object is not a GTA.Ped.
    ''' </summary>
    Friend Shared ReleaseHandler As Action(Of Object) = Sub(a) CType(a, GTA.Ped).Task.ClearAllImmediately()
    ''' <summary>
    ''' jdu expects the GTA.Tasks object itself rather than the ped, so passing a Ped here fails the
    ''' cast. The aliases further down split between these two argument shapes.
    ''' </summary>
    Friend Shared jdu As Action(Of Object) = Sub(a) CType(a, GTA.Tasks).ClearAllImmediately()
    Friend Shared jdg As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost).DrawDescriptions()
    Friend Shared DefaultAnimation As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).RunSequence()
    ''' <summary>
    ''' Target01 is a separate lambda with the same body as jdg. Target02 and Target03 copy
    ''' Target01, so replacing jdg does not affect them.
    ''' </summary>
    Friend Shared Target01 As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost).DrawDescriptions()
    Friend Shared Target02 As Action(Of Object) = Target01
    Friend Shared Target04 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).UpdateSelection()
    Friend Shared Target05 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).DrawMarkers()
    Friend Shared Target06 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).UpdateState()
    ''' <summary>
    ''' Target07 and EntryTarget need the nested AttackState instance. A PedBehaviorScript object,
    ''' which the neighbouring Target fields take, fails DirectCast here.
    ''' </summary>
    Friend Shared Target07 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.AttackState).RunBehaviorTick()
    Friend Shared Target08 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).CleanupEntity()
    Friend Shared Target09 As Action(Of Object) = Sub(a) DirectCast(a, Global.Game.Animation.dv).Update()
    Friend Shared EntryTarget As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.AttackState).remove()
    ''' <summary>
    ''' PedTarget accepts any GTA.Entity, not only peds.
    ''' </summary>
    Friend Shared PedTarget As Action(Of Object) = Sub(a) CType(a, GTA.Entity).MarkAsNoLongerNeeded()
    ''' <summary>
    ''' jdt and PlayHandle are two independent lambdas that both kill the ped, so changing one
    ''' leaves the other in place.
    ''' </summary>
    Friend Shared jdt As Action(Of Object) = Sub(a) CType(a, GTA.Ped).Kill()
    Friend Shared PlayHandle As Action(Of Object) = Sub(a) CType(a, GTA.Ped).Kill()
    ''' <summary>
    ''' From here on, each field copies either ReleaseHandler, which needs a Ped, or jdu, which
    ''' needs a Tasks object. Check which one before passing an argument.
    ''' </summary>
    Friend Shared StopAllToken As Action(Of Object) = ReleaseHandler
    Friend Shared PlayFirst As Action(Of Object) = ReleaseHandler
    Friend Shared PlaySecond As Action(Of Object) = jdu
    Friend Shared ApplyCall As Action(Of Object) = ReleaseHandler
    Friend Shared StopCall As Action(Of Object) = jdu
    Friend Shared Target03 As Action(Of Object) = Target01
    Friend Shared StopOp As Action(Of Object) = jdu
    Friend Shared Token As Action(Of Object) = jdu
    Friend Shared BoneTarget As Action(Of Object) = jdu
    Friend Shared StopSlot As Action(Of Object) = jdu
    Friend Shared ClearAll As Action(Of Object) = jdu
    Friend Shared OpB As Action(Of Object) = jdu
    Friend Shared OpA As Action(Of Object) = ReleaseHandler
    Friend Shared PlaySlot As Action(Of Object) = jdu
    Friend Shared PlayHandler As Action(Of Object) = jdu
    Friend Shared Handler As Action(Of Object) = jdu
    Friend Shared ApplyFirst As Action(Of Object) = ReleaseHandler
    Friend Shared ApplySecond As Action(Of Object) = jdu

    ''' <summary>
    ''' Apply and the nine subs after it differ only in name. Each hands a to the slot it is given,
    ''' so the cast and the action come wholly from that delegate.
    ''' </summary>
    Friend Shared Sub Apply(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Clear(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Invoke(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Play(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Release(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Run(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Start(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub [Stop](a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub StopAll(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub jea(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub
End Class
