''' <summary>Calls of the form (Entity, Double): the entity's maximum speed.</summary>
Friend NotInheritable Class EntityForcer
    ''' <summary>
    ''' MaxSpeed takes a Single, so CSng narrows the Double: 1.23456789 is stored as about 1.234568.
    ''' </summary>
    Friend Shared ApplyHandler As Action(Of GTA.Entity, Double) = Sub(e, v) e.MaxSpeed = CSng(v)
    Friend Shared ApplyTarget As Action(Of GTA.Entity, Double) = ApplyHandler
    Friend Shared ForceAccessor As Action(Of GTA.Entity, Double) = ApplyHandler
    Friend Shared izc As Action(Of GTA.Entity, Double) = ApplyHandler
    Friend Shared izd As Action(Of GTA.Entity, Double) = ApplyHandler

    Friend Shared Sub Apply(e As GTA.Entity, value As Double, slot As Action(Of GTA.Entity, Double))
        slot(e, value)
    End Sub

    Friend Shared Sub ize(e As GTA.Entity, value As Double, slot As Action(Of GTA.Entity, Double))
        slot(e, value)
    End Sub

    ''' <summary>
    ''' Push reads ApplyHandler at call time, so reassigning ApplyHandler changes Push but not the
    ''' four copies above.
    ''' </summary>
    Friend Shared Sub Push(e As GTA.Entity, value As Double)
        ApplyHandler(e, value)
    End Sub
End Class
