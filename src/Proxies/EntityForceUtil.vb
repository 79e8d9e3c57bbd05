''' <summary>Calls of the form (Entity, Vector3, Boolean): the entity is moved to a position.</summary>
Friend NotInheritable Class EntityForceUtil
    ''' <summary>
    ''' ism binds Game.Animation.SetPosition, and the four fields below copy it. So
    ''' ApplyForceHandler, despite its name, also ends in SetPosition.
    ''' </summary>
    Friend Shared ism As Action(Of GTA.Entity, GTA.Math.Vector3, Boolean) = AddressOf Game.Animation.SetPosition
    Friend Shared PlaceEntity As Action(Of GTA.Entity, GTA.Math.Vector3, Boolean) = ism
    Friend Shared SetPositionOp As Action(Of GTA.Entity, GTA.Math.Vector3, Boolean) = ism
    Friend Shared ApplyForceHandler As Action(Of GTA.Entity, GTA.Math.Vector3, Boolean) = ism
    Friend Shared PositionAccessor As Action(Of GTA.Entity, GTA.Math.Vector3, Boolean) = ism

    ''' <summary>
    ''' isn, Run, SetPosition, ApplyForce and Invoke all forward their three values unchanged to the
    ''' slot passed in; none of them interprets keepVelocity.
    ''' </summary>
    Friend Shared Sub isn(e As GTA.Entity, position As GTA.Math.Vector3, keepVelocity As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Boolean))
        slot(e, position, keepVelocity)
    End Sub

    Friend Shared Sub Run(e As GTA.Entity, position As GTA.Math.Vector3, keepVelocity As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Boolean))
        slot(e, position, keepVelocity)
    End Sub

    Friend Shared Sub SetPosition(e As GTA.Entity, position As GTA.Math.Vector3, keepVelocity As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Boolean))
        slot(e, position, keepVelocity)
    End Sub

    Friend Shared Sub ApplyForce(e As GTA.Entity, position As GTA.Math.Vector3, keepVelocity As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Boolean))
        slot(e, position, keepVelocity)
    End Sub

    Friend Shared Sub Invoke(e As GTA.Entity, position As GTA.Math.Vector3, keepVelocity As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Boolean))
        slot(e, position, keepVelocity)
    End Sub

    ''' <summary>
    ''' PlaceAt reads ism at call time, so a later assignment to ism redirects PlaceAt. The four
    ''' copies above keep the delegate they received at initialization.
    ''' </summary>
    Friend Shared Sub PlaceAt(e As GTA.Entity, position As GTA.Math.Vector3, keepVelocity As Boolean)
        ism(e, position, keepVelocity)
    End Sub
End Class
