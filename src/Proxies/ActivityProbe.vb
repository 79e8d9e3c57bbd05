''' <summary>Calls of the form (PedContext, Entity) As Double: PedContext.GetBagValue (the push strength for a ped or an object).</summary>
Friend NotInheritable Class ActivityProbe
    Friend Shared kte As Func(Of Object, GTA.Entity, Double) = Function(c As Object, e As GTA.Entity) DirectCast(c, App.PedBehaviorScript.PedContext).GetBagValue(e)
    Friend Shared MeasureHandler As Func(Of Object, GTA.Entity, Double) = kte
    Friend Shared MeasureOp As Func(Of Object, GTA.Entity, Double) = kte

    Friend Shared Function ktf(c As Object, e As GTA.Entity, slot As Func(Of Object, GTA.Entity, Double)) As Double
        Return slot(c, e)
    End Function

    Friend Shared Function Measure(c As Object, e As GTA.Entity, slot As Func(Of Object, GTA.Entity, Double)) As Double
        Return slot(c, e)
    End Function
End Class
