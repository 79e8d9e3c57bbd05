''' <summary>Calls of the form (Object) As Vector3: an entity's position, velocity, forward vector or rotation, a camera's position, a blip target's point. PositionReader is another name for it.</summary>
Friend NotInheritable Class EntityPosition
    ''' <summary>
    ''' iht reads Entity.Position and is the source for every position alias, from CoordsCall to
    ''' WorldPosition, including Key and Token. Each alias copies the delegate at type
    ''' initialization, so assigning iht later changes none of them, and an alias moved above iht
    ''' would start as Nothing.
    ''' </summary>
    Friend Shared iht As Func(Of Object, GTA.Math.Vector3) = Function(e As Object) DirectCast(e, GTA.Entity).Position
    ''' <summary>
    ''' Velocity is the entity's motion vector, not a place. PositionB and PositionDelegate copy
    ''' this delegate despite their names, so they return velocity.
    ''' </summary>
    Friend Shared ihv As Func(Of Object, GTA.Math.Vector3) = Function(e As Object) DirectCast(e, GTA.Entity).Velocity
    ''' <summary>
    ''' Reads a Camera, not an Entity, so passing an entity here throws InvalidCastException.
    ''' </summary>
    Friend Shared ihy As Func(Of Object, GTA.Math.Vector3) = Function(c As Object) DirectCast(c, GTA.Camera).Position
    ''' <summary>
    ''' The two BlipTarget calls differ: ihz returns GetTargetPosition and iia returns
    ''' CalculateDoorPosition. Only ihz has an alias, OwnPosition.
    ''' </summary>
    Friend Shared ihz As Func(Of Object, GTA.Math.Vector3) = Function(t As Object) DirectCast(t, App.PedBehaviorScript.PedContext.BlipTarget).GetTargetPosition()
    Friend Shared iia As Func(Of Object, GTA.Math.Vector3) = Function(t As Object) DirectCast(t, App.PedBehaviorScript.PedContext.BlipTarget).CalculateDoorPosition()
    ''' <summary>
    ''' Slot3 returns Rotation, while Slot and Slot1 return position and Slot2 returns velocity, so
    ''' the numbered slots do not all give the same kind of value.
    ''' </summary>
    Friend Shared Slot3 As Func(Of Object, GTA.Math.Vector3) = Function(e As Object) DirectCast(e, GTA.Entity).Rotation
    Friend Shared OwnPosition As Func(Of Object, GTA.Math.Vector3) = ihz
    Friend Shared CoordsCall As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared GetPositionFn As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared GetPositionHandle As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared GetPositionHandler As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared GetPositionProc As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared GetPositionSlot As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared Key As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared Position As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionA As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionAccessor As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionAction As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionCall As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionFn As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionFunc As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionGetter As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionHandle As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionHandler As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionOp As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionSlot As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionSource As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionTarget As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared Slot As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared Slot1 As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared Token As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared WorldPosition As Func(Of Object, GTA.Math.Vector3) = iht
    Friend Shared PositionB As Func(Of Object, GTA.Math.Vector3) = ihv
    Friend Shared SecondaryGetter As Func(Of Object, GTA.Math.Vector3) = ihv
    Friend Shared Slot2 As Func(Of Object, GTA.Math.Vector3) = ihv
    Friend Shared Velocity As Func(Of Object, GTA.Math.Vector3) = ihv
    Friend Shared VelocityFn As Func(Of Object, GTA.Math.Vector3) = ihv
    Friend Shared VelocityHandler As Func(Of Object, GTA.Math.Vector3) = ihv
    Friend Shared VelocityOp As Func(Of Object, GTA.Math.Vector3) = ihv
    Friend Shared VelocitySlot As Func(Of Object, GTA.Math.Vector3) = ihv
    Friend Shared VelocityTarget As Func(Of Object, GTA.Math.Vector3) = ihv
    Friend Shared PositionDelegate As Func(Of Object, GTA.Math.Vector3) = ihv
    ''' <summary>
    ''' ForwardOp, Orientation and PositionC copy Forward, so PositionC gives a direction rather
    ''' than a point, even though PositionA and PositionB return position and velocity.
    ''' </summary>
    Friend Shared Forward As Func(Of Object, GTA.Math.Vector3) = Function(e As Object) DirectCast(e, GTA.Entity).ForwardVector
    Friend Shared ForwardOp As Func(Of Object, GTA.Math.Vector3) = Forward
    Friend Shared Orientation As Func(Of Object, GTA.Math.Vector3) = Forward
    Friend Shared PositionC As Func(Of Object, GTA.Math.Vector3) = Forward

    ''' <summary>
    ''' Get, GetPosition, GetVector, Invoke, Read, Run and iib are the same pass-through.
    ''' GetPosition with the Velocity slot returns velocity, because only the slot decides what is
    ''' read.
    ''' </summary>
    Friend Shared Function [Get](e As Object, slot As Func(Of Object, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e)
    End Function

    Friend Shared Function GetPosition(e As Object, slot As Func(Of Object, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e)
    End Function

    Friend Shared Function GetVector(e As Object, slot As Func(Of Object, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e)
    End Function

    Friend Shared Function Invoke(e As Object, slot As Func(Of Object, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e)
    End Function

    Friend Shared Function Read(e As Object, slot As Func(Of Object, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e)
    End Function

    Friend Shared Function Run(e As Object, slot As Func(Of Object, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e)
    End Function

    Friend Shared Function iib(e As Object, slot As Func(Of Object, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e)
    End Function
End Class
