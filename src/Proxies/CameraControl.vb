''' <summary>Calls of the form (Object, Single): a Single setter of an entity, vehicle or blip.</summary>
Friend NotInheritable Class CameraControl
    ''' <summary>
    ''' Each delegate here casts o to the type whose property it sets. For example, a Blip passed to
    ''' HeadingAccessor throws InvalidCastException, while a Vehicle works because it is an Entity.
    ''' </summary>
    Friend Shared HeadingAccessor As Action(Of Object, Single) = Sub(o, v) DirectCast(o, GTA.Entity).Heading = v
    Friend Shared SetHeadingFn As Action(Of Object, Single) = HeadingAccessor
    Friend Shared SetHeadingHandler As Action(Of Object, Single) = HeadingAccessor
    Friend Shared SetHeadingTarget As Action(Of Object, Single) = HeadingAccessor
    Friend Shared iwz As Action(Of Object, Single) = HeadingAccessor
    ''' <summary>
    ''' EngineHealthOp and TankHealthOp specifically require a Vehicle, and Target01 requires a
    ''' Blip; none of the three has an alias.
    ''' </summary>
    Friend Shared EngineHealthOp As Action(Of Object, Single) = Sub(o, v) DirectCast(o, GTA.Vehicle).EngineHealth = v
    Friend Shared TankHealthOp As Action(Of Object, Single) = Sub(o, v) DirectCast(o, GTA.Vehicle).PetrolTankHealth = v
    Friend Shared Target01 As Action(Of Object, Single) = Sub(o, v) DirectCast(o, GTA.Blip).Scale = v
    ''' <summary>
    ''' ixg copies this delegate at initialization, so ApplyProxy and ixg both set MaxSpeed.
    ''' </summary>
    Friend Shared ApplyProxy As Action(Of Object, Single) = Sub(o, v) DirectCast(o, GTA.Entity).MaxSpeed = v
    Friend Shared ixg As Action(Of Object, Single) = ApplyProxy

    ''' <summary>
    ''' Apply, Run, SetHeading, SetHealth and ixi all call slot(o, value) in the same way.
    ''' SetHeading changes the heading only if it is given one of the heading delegates.
    ''' </summary>
    Friend Shared Sub Apply(o As Object, value As Single, slot As Action(Of Object, Single))
        slot(o, value)
    End Sub

    Friend Shared Sub Run(o As Object, value As Single, slot As Action(Of Object, Single))
        slot(o, value)
    End Sub

    Friend Shared Sub SetHeading(o As Object, value As Single, slot As Action(Of Object, Single))
        slot(o, value)
    End Sub

    Friend Shared Sub SetHealth(o As Object, value As Single, slot As Action(Of Object, Single))
        slot(o, value)
    End Sub

    Friend Shared Sub ixi(o As Object, value As Single, slot As Action(Of Object, Single))
        slot(o, value)
    End Sub
End Class
