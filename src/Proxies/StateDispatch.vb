''' <summary>Calls of the form (StateBase, ByRef Entity, Vector3, Boolean): the base StateBase.AcquireTarget without virtual dispatch (zf.krl), from inside an override. StateHooks is another name for this class.</summary>
Friend NotInheritable Class StateDispatch
    Friend Shared EnterOp As zf.TargetAcquirer = zf.krl
    Friend Shared Token As zf.TargetAcquirer = zf.krl

    Friend Shared Sub Enter(s As Object, ByRef target As GTA.Entity, offset As GTA.Math.Vector3, enabled As Boolean, slot As zf.TargetAcquirer)
        slot(s, target, offset, enabled)
    End Sub

    Friend Shared Sub Begin(s As Object, ByRef target As GTA.Entity, offset As GTA.Math.Vector3, enabled As Boolean, slot As zf.TargetAcquirer)
        slot(s, target, offset, enabled)
    End Sub
End Class
