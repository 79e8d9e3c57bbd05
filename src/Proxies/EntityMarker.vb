''' <summary>Calls of the form (Object): the mod's own steps on a context, script or tracker, and a few entity, camera and task calls.</summary>
Friend NotInheritable Class EntityMarker
    ''' <summary>
    ''' Each lambda casts its Object argument to the type it names, so the caller must pass a
    ''' matching instance. Every alias copies a delegate at type initialization and must stay below
    ''' the field it copies.
    ''' </summary>
    Friend Shared ipu As Action(Of Object) = Sub(o As Object) DirectCast(o, GTA.Ped).ClearBloodDamage()
    Friend Shared PedAccessor As Action(Of Object) = ipu
    ''' <summary>
    ''' The cast is to Entity, so unlike ipu this accepts any entity, not only peds; Token and Op
    ''' copy it.
    ''' </summary>
    Friend Shared MarkTarget As Action(Of Object) = Sub(o As Object) DirectCast(o, GTA.Entity).ClearLastWeaponDamage()
    Friend Shared Token As Action(Of Object) = MarkTarget
    Friend Shared Op As Action(Of Object) = MarkTarget
    Friend Shared UnmarkFn As Action(Of Object) = Sub(o As Object) DirectCast(o, GTA.Entity).ResetAlpha()
    Friend Shared ClearFunc As Action(Of Object) = UnmarkFn
    ''' <summary>
    ''' Destroys the camera. [RemoveHandler] needs brackets because RemoveHandler is a VB keyword.
    ''' </summary>
    Friend Shared ipv As Action(Of Object) = Sub(o As Object) DirectCast(o, GTA.Camera).Destroy()
    Friend Shared [RemoveHandler] As Action(Of Object) = ipv
    ''' <summary>
    ''' Cower always gets the fixed duration -1, and callers cannot pass their own.
    ''' </summary>
    Friend Shared PrimaryAction As Action(Of Object) = Sub(o As Object) DirectCast(o, GTA.Tasks).Cower(-1)
    Friend Shared SecondaryAction As Action(Of Object) = Sub(o As Object) DirectCast(o, GTA.Tasks).WanderAround()
    Friend Shared RefreshAction As Action(Of Object) = Sub(o As Object) DirectCast(o, Global.Game.Animation.ObjectHandle).Refresh()
    ''' <summary>
    ''' ScriptAccessor and FinishAction copy ipt, so all three run ProcessStageLogic.
    ''' </summary>
    Friend Shared ipt As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript).ProcessStageLogic()
    Friend Shared ScriptAccessor As Action(Of Object) = ipt
    Friend Shared FinishAction As Action(Of Object) = ipt
    Friend Shared FadeAction As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript).ProcessIdleState()
    Friend Shared SuitChangeAction As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript).UpdateBehavior()
    Friend Shared FlyUpAction As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript).ProcessEncounter()
    Friend Shared Target01 As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript.InteractionModes).getKicked()
    ''' <summary>
    ''' ipl, MarkContext and MarkOp all run Initialize.
    ''' </summary>
    Friend Shared ipl As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).Initialize()
    Friend Shared MarkContext As Action(Of Object) = ipl
    Friend Shared MarkOp As Action(Of Object) = ipl
    ''' <summary>
    ''' Target02, ResetArchive, Archived and Removed all run CleanUp. Target02 and ResetArchive are
    ''' separate lambdas with the same body, so reassigning one leaves the other as it was.
    ''' </summary>
    Friend Shared Target02 As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).CleanUp()
    ''' <summary>
    ''' Target03 and ResetOp are separate lambdas that both run ClearActions, and Handler copies
    ''' ResetOp.
    ''' </summary>
    Friend Shared Target03 As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).ClearActions()
    Friend Shared ResetOp As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).ClearActions()
    Friend Shared Handler As Action(Of Object) = ResetOp
    Friend Shared ResetArchive As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).CleanUp()
    Friend Shared Archived As Action(Of Object) = ResetArchive
    Friend Shared Removed As Action(Of Object) = ResetArchive
    Friend Shared ActivateTarget As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript.PedContext).UpdateIdle()
    ''' <summary>
    ''' Casts to AttackState, and MarkHandler below casts to PedSettings, so neither accepts a
    ''' PedContext; ResetTarget copies MarkHandler.
    ''' </summary>
    Friend Shared Cleared As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript.AttackState).RunBehaviorTick()
    Friend Shared MarkHandler As Action(Of Object) = Sub(o As Object) DirectCast(o, App.PedBehaviorScript.PedSettings).SyncFlightState()
    Friend Shared ResetTarget As Action(Of Object) = MarkHandler

    ''' <summary>
    ''' Clear through ipw are interchangeable, since each only invokes slot with o. The slot chosen,
    ''' not the method name, decides the step, and a Nothing slot throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Clear(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Invoke(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Mark(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Remove(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Reset(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Run(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Unmark(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub Update(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub

    Friend Shared Sub ipw(o As Object, slot As Action(Of Object))
        slot(o)
    End Sub
End Class
