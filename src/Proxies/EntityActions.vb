''' <summary>Calls of the form (Object, Vector3): an entity's velocity, force, position or rotation set, a camera's position set, and the ped tasks that take a point (run to, go to, turn to, aim at, look at).</summary>
Friend NotInheritable Class EntityActions
    ''' <summary>
    ''' Every base delegate here takes its target as Object and converts it with DirectCast. A wrong
    ''' type throws InvalidCastException, and Nothing stays Nothing, so the member access then
    ''' throws NullReferenceException. izf, izm and izg expect an Entity, izn and izq a Tasks, and
    ''' izp a Camera.
    ''' </summary>
    Friend Shared izf As Action(Of Object, GTA.Math.Vector3) = Sub(e As Object, v As GTA.Math.Vector3) DirectCast(e, GTA.Entity).Velocity = v
    Friend Shared izm As Action(Of Object, GTA.Math.Vector3) = Sub(e As Object, v As GTA.Math.Vector3) DirectCast(e, GTA.Entity).ApplyForce(v)
    Friend Shared izg As Action(Of Object, GTA.Math.Vector3) = Sub(e As Object, v As GTA.Math.Vector3) DirectCast(e, GTA.Entity).Rotation = v
    Friend Shared izn As Action(Of Object, GTA.Math.Vector3) = Sub(t As Object, v As GTA.Math.Vector3) DirectCast(t, GTA.Tasks).RunTo(v)
    Friend Shared izq As Action(Of Object, GTA.Math.Vector3) = Sub(t As Object, v As GTA.Math.Vector3) DirectCast(t, GTA.Tasks).GoTo(v)
    Friend Shared izp As Action(Of Object, GTA.Math.Vector3) = Sub(c As Object, v As GTA.Math.Vector3) DirectCast(c, GTA.Camera).Position = v
    Friend Shared FaceTowards As Action(Of Object, GTA.Math.Vector3) = Sub(t As Object, v As GTA.Math.Vector3) DirectCast(t, GTA.Tasks).TurnTo(v)
    ''' <summary>
    ''' AimAt always receives -1 as its second argument here, so callers going through this delegate
    ''' cannot choose that value.
    ''' </summary>
    Friend Shared AimAtOp As Action(Of Object, GTA.Math.Vector3) = Sub(t As Object, v As GTA.Math.Vector3) DirectCast(t, GTA.Tasks).AimAt(v, -1)
    Friend Shared LookAtOp As Action(Of Object, GTA.Math.Vector3) = Sub(t As Object, v As GTA.Math.Vector3) DirectCast(t, GTA.Tasks).LookAt(v)
    Friend Shared MoveCall As Action(Of Object, GTA.Math.Vector3) = Sub(e As Object, v As GTA.Math.Vector3) DirectCast(e, GTA.Entity).Position = v
    ''' <summary>
    ''' Despite its name, this delegate casts its target to PedBehaviorScript.PedContext.PedWatcher
    ''' and passes the vector to UpdatePosition; no rotation is set.
    ''' </summary>
    Friend Shared RotationOp As Action(Of Object, GTA.Math.Vector3) = Sub(w As Object, v As GTA.Math.Vector3) DirectCast(w, App.PedBehaviorScript.PedContext.PedWatcher).UpdatePosition(v)
    ''' <summary>
    ''' Aliases copy their base delegate's reference when the type initializes, in declaration
    ''' order, so they must stay below izf, izm and izg. OpB sets Rotation, the fields from AddForce
    ''' through SetOffsetCall call ApplyForce, and the rest set Velocity whatever their names say.
    ''' </summary>
    Friend Shared OpB As Action(Of Object, GTA.Math.Vector3) = izg
    Friend Shared AddForce As Action(Of Object, GTA.Math.Vector3) = izm
    Friend Shared ApplyTarget As Action(Of Object, GTA.Math.Vector3) = izm
    Friend Shared ForceTarget As Action(Of Object, GTA.Math.Vector3) = izm
    Friend Shared ApplyForceHandle As Action(Of Object, GTA.Math.Vector3) = izm
    Friend Shared ApplyForceHandler As Action(Of Object, GTA.Math.Vector3) = izm
    Friend Shared ApplyForceRun As Action(Of Object, GTA.Math.Vector3) = izm
    Friend Shared ForceFn As Action(Of Object, GTA.Math.Vector3) = izm
    Friend Shared OpC As Action(Of Object, GTA.Math.Vector3) = izm
    Friend Shared Token As Action(Of Object, GTA.Math.Vector3) = izm
    Friend Shared SetOffsetCall As Action(Of Object, GTA.Math.Vector3) = izm
    ''' <summary>
    ''' ApplyForceProc, further down this block, sets Velocity rather than applying a force, because
    ''' it copies izf.
    ''' </summary>
    Friend Shared ApplyHandler As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared ApplySlot As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared OpA As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared SetVelocity As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared TargetA As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared TargetB As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared VelocityOp As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared VelocityTarget As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared ApplyForceProc As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared VelocityApply As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared SetVelocitySlot As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared Slot1 As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared Target As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared Target01 As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared Key As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared VelocityFn As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared SetVelocityHandler As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared VelocityAccessor As Action(Of Object, GTA.Math.Vector3) = izf
    Friend Shared VelocityCall As Action(Of Object, GTA.Math.Vector3) = izf

    ''' <summary>
    ''' Each of the ten methods here only calls slot(e, v), so the action is chosen entirely by the
    ''' delegate the caller passes. For example, Push(ped, v, SetVelocity) assigns Velocity and
    ''' Move(entity, v, AddForce) applies a force. A slot of Nothing throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Apply(e As Object, v As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3))
        slot(e, v)
    End Sub

    Friend Shared Sub ApplyForce(e As Object, v As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3))
        slot(e, v)
    End Sub

    Friend Shared Sub ApplyVelocity(e As Object, v As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3))
        slot(e, v)
    End Sub

    Friend Shared Sub Invoke(e As Object, v As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3))
        slot(e, v)
    End Sub

    Friend Shared Sub Move(e As Object, v As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3))
        slot(e, v)
    End Sub

    Friend Shared Sub Push(e As Object, v As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3))
        slot(e, v)
    End Sub

    Friend Shared Sub Run(e As Object, v As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3))
        slot(e, v)
    End Sub

    ''' <summary>
    ''' SetOffset computes no offset itself; given SetOffsetCall, it applies v as a force like any
    ''' other izm alias.
    ''' </summary>
    Friend Shared Sub SetOffset(e As Object, v As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3))
        slot(e, v)
    End Sub

    Friend Shared Sub SetVector(e As Object, v As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3))
        slot(e, v)
    End Sub

    ''' <summary>
    ''' This method has the same single call as the other nine, and e must be of the type the chosen
    ''' slot casts to.
    ''' </summary>
    Friend Shared Sub izr(e As Object, v As GTA.Math.Vector3, slot As Action(Of Object, GTA.Math.Vector3))
        slot(e, v)
    End Sub
End Class
