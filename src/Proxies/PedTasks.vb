''' <summary>Calls of the form (Model, Vector3, Double, Object): clearing leftover props of a model near a point; (Ped, Integer, Ped, Boolean): damage dealt to a ped by another; (Entity, Ped, Double, Integer): a ped turning to another; (Ped, Double): ending a ped's secondary task with a blend-out.</summary>
Friend NotInheritable Class PedTasks
    Friend Shared knb As Action(Of Object, GTA.Math.Vector3, Double, Object) = Sub(m As Object, p As GTA.Math.Vector3, r As Double, x As Object) Global.Game.Animation.DeleteModelsNear(DirectCast(m, GTA.Model), p, r, DirectCast(x, GTA.Entity))
    Friend Shared Runner As Action(Of Object, GTA.Math.Vector3, Double, Object) = knb
    Friend Shared ApplyFn As Action(Of GTA.Ped, Integer, GTA.Ped, Boolean) = AddressOf Global.Game.Animation.DamagePed
    Friend Shared EngageOp As Action(Of GTA.Entity, GTA.Ped, Double, Integer) = Sub(e As GTA.Entity, t As GTA.Ped, d As Double, ms As Integer) DirectCast(e, GTA.Ped).Task.TurnTo(t, ms)
    Friend Shared Token As Action(Of GTA.Entity, GTA.Ped, Double, Integer) = EngageOp
    Friend Shared Slot1 As Action(Of GTA.Ped, Double) = AddressOf Global.Game.Animation.StopPedSecondaryTask
    Friend Shared RunTarget As Action(Of GTA.Ped, Double) = Slot1

    Friend Shared Sub Run(m As Object, position As GTA.Math.Vector3, radius As Double, p4 As Object, slot As Action(Of Object, GTA.Math.Vector3, Double, Object))
        slot(m, position, radius, p4)
    End Sub

    Friend Shared Sub knc(m As Object, position As GTA.Math.Vector3, radius As Double, p4 As Object, slot As Action(Of Object, GTA.Math.Vector3, Double, Object))
        slot(m, position, radius, p4)
    End Sub

    Friend Shared Sub Apply(p As GTA.Ped, amount As Integer, attacker As GTA.Ped, armorFirst As Boolean, slot As Action(Of GTA.Ped, Integer, GTA.Ped, Boolean))
        slot(p, amount, attacker, armorFirst)
    End Sub

    Friend Shared Sub Engage(e As GTA.Entity, target As GTA.Ped, distance As Double, ms As Integer, slot As Action(Of GTA.Entity, GTA.Ped, Double, Integer))
        slot(e, target, distance, ms)
    End Sub

    Friend Shared Sub Follow(e As GTA.Entity, target As GTA.Ped, distance As Double, ms As Integer, slot As Action(Of GTA.Entity, GTA.Ped, Double, Integer))
        slot(e, target, distance, ms)
    End Sub

    Friend Shared Sub Invoke(p As GTA.Ped, blendOut As Double, slot As Action(Of GTA.Ped, Double))
        slot(p, blendOut)
    End Sub

    Friend Shared Sub Run(p As GTA.Ped, blendOut As Double, slot As Action(Of GTA.Ped, Double))
        slot(p, blendOut)
    End Sub
End Class
