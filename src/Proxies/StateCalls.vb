''' <summary>Calls of the form (StateBase, ByRef Entity, Vector3, Boolean): the base StateBase.AcquireTarget, called without virtual dispatch (zf.krl).</summary>
Friend NotInheritable Class StateCalls
    Friend Shared BeginCall As zf.TargetAcquirer = zf.krl

    Friend Shared Sub Begin(s As Object, ByRef target As GTA.Entity, offset As GTA.Math.Vector3, enabled As Boolean, slot As zf.TargetAcquirer)
        slot(s, target, offset, enabled)
    End Sub
End Class
