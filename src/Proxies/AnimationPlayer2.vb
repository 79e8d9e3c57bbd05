''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class AnimationPlayer2
    Friend Shared ReleaseHandler As Action(Of Object) = Sub(a) CType(a, GTA.Ped).Task.ClearAllImmediately()
    Friend Shared jdu As Action(Of Object) = Sub(a) CType(a, GTA.Tasks).ClearAllImmediately()
    Friend Shared jdg As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost).DrawDescriptions()
    Friend Shared DefaultAnimation As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).RunSequence()
    Friend Shared Target01 As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost).DrawDescriptions()
    ' Target not worked out yet: l own: overlay per-tick draw
    Friend Shared Target02 As Action(Of Object)
    ' Target not worked out yet: l own: PedBehaviorScript Sub() every 100-count while IsTargetLocked
    Friend Shared Target04 As Action(Of Object)
    ' Target not worked out yet: l own: PedBehaviorScript Sub() (errors -> help text 20774)
    Friend Shared Target05 As Action(Of Object)
    ' Target not worked out yet: l own: PedBehaviorScript Sub() (errors -> help text 20840)
    Friend Shared Target06 As Action(Of Object)
    ' Target not worked out yet: l own: AttackState per-tick Sub()
    Friend Shared Target07 As Action(Of Object)
    Friend Shared Target08 As Action(Of Object) = Sub(a) Global.Game.Animation.Update()
    Friend Shared Target09 As Action(Of Object) = Sub(a) DirectCast(a, Global.Game.Animation.dv).Update()
    Friend Shared EntryTarget As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.AttackState).remove()
    Friend Shared PedTarget As Action(Of Object) = Sub(a) CType(a, GTA.Entity).MarkAsNoLongerNeeded()
    Friend Shared jdt As Action(Of Object) = Sub(a) CType(a, GTA.Ped).Kill()
    Friend Shared PlayHandle As Action(Of Object) = Sub(a) CType(a, GTA.Ped).Kill()
    ' Target not worked out yet: l unknown Sub on entity (sibling copy names it Release)
    Friend Shared StopAllToken As Action(Of Object)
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
