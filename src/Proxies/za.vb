''' <summary>Calls of the form (PedDamageHandler, Entity, Double): PedDamageHandler.ApplyHit.</summary>
Friend NotInheritable Class za
    ''' <summary>
    ''' The handler arrives as Object and is cast, so any other type throws InvalidCastException
    ''' before ApplyHit runs.
    ''' </summary>
    Friend Shared kqy As Action(Of Object, GTA.Entity, Double) = Sub(handler As Object, o As GTA.Entity, s As Double) DirectCast(handler, App.PedBehaviorScript.PedContext.PedDamageHandler).ApplyHit(o, s)

    Friend Shared Sub kqz(handler As Object, o As GTA.Entity, s As Double, slot As Action(Of Object, GTA.Entity, Double))
        slot(handler, o, s)
    End Sub
End Class
