''' <summary>Calls of the form (Object, Boolean): a state's Halt (its own override, or the base one non-virtually from inside an override), the persistence of an entity, and a head cut's reactions.</summary>
Friend NotInheritable Class Holder30
    ''' <summary>
    ''' Slot02 runs StateBase's own Halt even when the object overrides it, because it goes through
    ''' HaltBase and the emitted non-virtual call.
    ''' </summary>
    Friend Shared Holder30Slot02 As Action(Of Object, Boolean) = AddressOf HaltBase
    ''' <summary>
    ''' Slots 03 to 13 call Halt through virtual dispatch, so an override in the object's actual
    ''' state type runs; their bodies are identical, but each field holds its own delegate instance.
    ''' </summary>
    Friend Shared Holder30Slot03 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    Friend Shared Holder30Slot04 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    Friend Shared Holder30Slot05 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    Friend Shared Holder30Slot06 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    Friend Shared Holder30Slot07 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    Friend Shared Holder30Slot08 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    Friend Shared Holder30Slot09 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    Friend Shared Holder30Slot10 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    Friend Shared Holder30Slot11 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    Friend Shared Holder30Slot12 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    Friend Shared Holder30Slot13 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).Halt(v)
    ''' <summary>
    ''' Slot14 writes the Boolean straight to the entity's IsPersistent property, so any GTA.Entity
    ''' passes the cast.
    ''' </summary>
    Friend Shared Holder30Slot14 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, GTA.Entity).IsPersistent = v
    ''' <summary>
    ''' Slot15 expects a BodyHit and passes the flag to ApplyBodyReactions.
    ''' </summary>
    Friend Shared Holder30Slot15 As Action(Of Object, Boolean) = Sub(o As Object, v As Boolean) DirectCast(o, Menu.ScriptHost.Incidents.PedEffects.BodyHit).ApplyBodyReactions(v)
    ''' <summary>
    ''' Slot16 copies Slot15's delegate, which works only because Slot15's initializer sits on the
    ''' line above.
    ''' </summary>
    Friend Shared Holder30Slot16 As Action(Of Object, Boolean) = Holder30Slot15

    ''' <summary>
    ''' Invoke, InvokeSlot02, Run, SetFlag and lta are identical: each runs the given slot on the
    ''' object and value, whatever the slot does.
    ''' </summary>
    Friend Shared Sub Invoke(o As Object, value As Boolean, slot As Action(Of Object, Boolean))
        slot(o, value)
    End Sub

    ''' <summary>
    ''' Same as Invoke; it runs whichever slot it is given.
    ''' </summary>
    Friend Shared Sub InvokeSlot02(o As Object, value As Boolean, slot As Action(Of Object, Boolean))
        slot(o, value)
    End Sub

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Sub Run(o As Object, value As Boolean, slot As Action(Of Object, Boolean))
        slot(o, value)
    End Sub

    ''' <summary>
    ''' Same as Invoke; it sets a flag only when given a slot that does.
    ''' </summary>
    Friend Shared Sub SetFlag(o As Object, value As Boolean, slot As Action(Of Object, Boolean))
        slot(o, value)
    End Sub

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Sub lta(o As Object, value As Boolean, slot As Action(Of Object, Boolean))
        slot(o, value)
    End Sub

    ''' <summary>StateBase.Halt called without virtual dispatch: MyBase.Halt from inside an override.</summary>
    Private Shared ReadOnly BaseHalt As Action(Of Object, Boolean) = BuildBaseHalt()

    ''' <summary>
    ''' BaseHalt is read when HaltBase is called, not when Slot02 is created, so Slot02 can be
    ''' declared before BaseHalt.
    ''' </summary>
    Private Shared Sub HaltBase(o As Object, value As Boolean)
        BaseHalt(o, value)
    End Sub

    ''' <summary>
    ''' Builds the emitted non-virtual call once, while Holder30's shared fields are initialized; if
    ''' no instance Halt(Boolean) is found, the Emit of the call receives Nothing and throws, which
    ''' makes Holder30 fail to initialize.
    ''' </summary>
    Private Shared Function BuildBaseHalt() As Action(Of Object, Boolean)
        Dim target As Reflection.MethodInfo = GetType(App.PedBehaviorScript.PedContext.StateBase).GetMethod("Halt", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic, Nothing, New Type() {GetType(Boolean)}, Nothing)
        ' The method returns nothing, takes (Object, Boolean) and belongs to StateBase, and its
        ' last argument True skips visibility checks, so it can call a Halt that is not public.
        Dim method As New Reflection.Emit.DynamicMethod("HaltBase", Nothing, New Type() {GetType(Object), GetType(Boolean)}, GetType(App.PedBehaviorScript.PedContext.StateBase), True)
        Dim il As Reflection.Emit.ILGenerator = method.GetILGenerator()
        il.Emit(Reflection.Emit.OpCodes.Ldarg_0)
        ' Castclass throws InvalidCastException when the first argument is not a StateBase.
        il.Emit(Reflection.Emit.OpCodes.Castclass, GetType(App.PedBehaviorScript.PedContext.StateBase))
        il.Emit(Reflection.Emit.OpCodes.Ldarg_1)
        ' Call, unlike Callvirt, does not look up overrides, so StateBase's Halt runs even on an
        ' instance of a type that overrides it.
        il.Emit(Reflection.Emit.OpCodes.Call, target)
        il.Emit(Reflection.Emit.OpCodes.Ret)
        ' The dynamic method is wrapped as Action(Of Object, Boolean), so HaltBase can call it
        ' like any other slot.
        Return DirectCast(method.CreateDelegate(GetType(Action(Of Object, Boolean))), Action(Of Object, Boolean))
    End Function
End Class
