''' <summary>Calls of the form (PedContext, Entity, Vector3, Double, Integer, Double, Double, Double): PedContext.ApplyEffect, the hit that launches the struck entity.</summary>
Friend NotInheritable Class Holder31
    ''' <summary>
    ''' The parameter order mirrors ApplyEffect after the context: source, direction, force, damage,
    ''' radius, bonus, scale.
    ''' </summary>
    Friend Delegate Sub EffectApplier(context As Object, source As GTA.Entity, direction As GTA.Math.Vector3, force As Double, damage As Integer, radius As Double, bonus As Double, scale As Double)

    ''' <summary>
    ''' The context is cast to PedContext, and the seven remaining arguments reach ApplyEffect in
    ''' the same order.
    ''' </summary>
    Friend Shared Holder31Slot01 As EffectApplier = Sub(c, s, d, f, dm, r, b, sc) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyEffect(s, d, f, dm, r, b, sc)

    ''' <summary>
    ''' Invoke and ltc are identical; both forward all eight arguments to the slot.
    ''' </summary>
    Friend Shared Sub Invoke(context As Object, source As GTA.Entity, direction As GTA.Math.Vector3, force As Double, damage As Integer, radius As Double, bonus As Double, scale As Double, slot As EffectApplier)
        slot(context, source, direction, force, damage, radius, bonus, scale)
    End Sub

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Sub ltc(context As Object, source As GTA.Entity, direction As GTA.Math.Vector3, force As Double, damage As Integer, radius As Double, bonus As Double, scale As Double, slot As EffectApplier)
        slot(context, source, direction, force, damage, radius, bonus, scale)
    End Sub
End Class
