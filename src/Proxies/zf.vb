''' <summary>Calls of the form (StateBase, ByRef Entity, Vector3, Boolean): StateBase.AcquireTarget; krl is the base one, called without virtual dispatch (MyBase.AcquireTarget from inside an override).</summary>
Friend NotInheritable Class zf
    ''' <summary>
    ''' target is ByRef, so any entity that AcquireTarget stores in it reaches the caller of krn
    ''' through the delegate.
    ''' </summary>
    Friend Delegate Sub TargetAcquirer(s As Object, ByRef target As GTA.Entity, offset As GTA.Math.Vector3, enabled As Boolean)

    ''' <summary>
    ''' This is an ordinary virtual call, so an override in the state's own type runs.
    ''' </summary>
    Friend Shared krk As TargetAcquirer = Sub(s As Object, ByRef target As GTA.Entity, offset As GTA.Math.Vector3, enabled As Boolean) DirectCast(s, App.PedBehaviorScript.PedContext.StateBase).AcquireTarget(target, offset, enabled)
    Friend Shared krl As TargetAcquirer = BuildBaseAcquireTarget()

    Friend Shared Sub krn(s As Object, ByRef target As GTA.Entity, offset As GTA.Math.Vector3, enabled As Boolean, slot As TargetAcquirer)
        slot(s, target, offset, enabled)
    End Sub

    Private Shared Function BuildBaseAcquireTarget() As TargetAcquirer
        Dim stateType As Type = GetType(App.PedBehaviorScript.PedContext.StateBase)
        Dim target As Reflection.MethodInfo = stateType.GetMethod(NameOf(App.PedBehaviorScript.PedContext.StateBase.AcquireTarget), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic, Nothing, New Type() {GetType(GTA.Entity).MakeByRefType(), GetType(GTA.Math.Vector3), GetType(Boolean)}, Nothing)
        ' The method is owned by StateBase with visibility checks skipped, so the emitted body may
        ' call AcquireTarget even when it is not public.
        Dim method As New Reflection.Emit.DynamicMethod("AcquireTargetBase", Nothing, New Type() {GetType(Object), GetType(GTA.Entity).MakeByRefType(), GetType(GTA.Math.Vector3), GetType(Boolean)}, stateType, True)
        Dim il As Reflection.Emit.ILGenerator = method.GetILGenerator()
        il.Emit(Reflection.Emit.OpCodes.Ldarg_0)
        il.Emit(Reflection.Emit.OpCodes.Castclass, stateType)
        ' Argument 1 is already the address of the caller's variable, so it is passed on unchanged
        ' and writes still reach that variable.
        il.Emit(Reflection.Emit.OpCodes.Ldarg_1)
        il.Emit(Reflection.Emit.OpCodes.Ldarg_2)
        il.Emit(Reflection.Emit.OpCodes.Ldarg_3)
        ' This is Call, not Callvirt, so StateBase's own body runs even when the object's type
        ' overrides it, as MyBase.AcquireTarget would.
        il.Emit(Reflection.Emit.OpCodes.Call, target)
        il.Emit(Reflection.Emit.OpCodes.Ret)
        Return DirectCast(method.CreateDelegate(GetType(TargetAcquirer)), TargetAcquirer)
    End Function
End Class
