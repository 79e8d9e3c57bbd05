''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class EntityCleanup
    ''' <summary>
    ''' CType throws InvalidCastException when the argument is not a GTA.Entity, and that error only
    ''' appears when the delegate runs. PrepareToken, declared last, holds this same delegate
    ''' instance.
    ''' </summary>
    Friend Shared RegisterHandler As Action(Of Object) = Sub(a) CType(a, GTA.Entity).MarkAsNoLongerNeeded()
    ''' <summary>
    ''' jjc is the source for most of the aliases below. Shared fields initialize in text order, so
    ''' jjc must stay declared above them; otherwise they would copy Nothing.
    ''' </summary>
    Friend Shared jjc As Action(Of Object) = Sub(a) CType(a, GTA.Entity).Detach()
    ''' <summary>
    ''' jip and DefaultTarget are two separate lambdas with the same body. They act alike, but they
    ''' are different delegate instances, so comparing them by reference gives False.
    ''' </summary>
    Friend Shared jip As Action(Of Object) = Sub(a) DirectCast(a, Global.PedTracking.PedSystem.Entity2).save()
    Friend Shared jiu As Action(Of Object) = Sub(a) CType(a, GTA.Tasks).ClearAll()
    ''' <summary>
    ''' ClearSlot copies jiu, the ClearAll variant, not this ClearAllImmediately one.
    ''' </summary>
    Friend Shared ClearRef As Action(Of Object) = Sub(a) CType(a, GTA.Tasks).ClearAllImmediately()
    Friend Shared DefaultTarget As Action(Of Object) = Sub(a) DirectCast(a, Global.PedTracking.PedSystem.Entity2).save()
    Friend Shared PrepareSlot As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).HandleGroundPunch()
    Friend Shared RefreshSlot As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).DrawTargetMarkers()
    Friend Shared ReleaseTarget As Action(Of Object) = Sub(a) DirectCast(a, Global.Game.Animation.AttackProfile).Update()
    Friend Shared CloseSlot As Action(Of Object) = Sub(a) CType(a, IO.StreamReader).Close()
    ''' <summary>
    ''' CloseSlot and DisposeSlot both expect a StreamReader, and no other field in this class
    ''' copies either of them.
    ''' </summary>
    Friend Shared DisposeSlot As Action(Of Object) = Sub(a) CType(a, IO.StreamReader).Dispose()
    Friend Shared CleanCall As Action(Of Object) = jjc
    Friend Shared Key As Action(Of Object) = jjc
    Friend Shared DetachSlot As Action(Of Object) = jjc
    Friend Shared Token As Action(Of Object) = jjc
    Friend Shared ReleaseSlot As Action(Of Object) = jjc
    Friend Shared Target As Action(Of Object) = jjc
    Friend Shared ReleaseSource As Action(Of Object) = jjc
    Friend Shared ClearSlot As Action(Of Object) = jiu
    Friend Shared Detach As Action(Of Object) = jjc
    Friend Shared Op As Action(Of Object) = jjc
    Friend Shared ReleaseHandler As Action(Of Object) = jjc
    Friend Shared RunFn As Action(Of Object) = jjc
    Friend Shared Field As Action(Of Object) = jjc
    Friend Shared ClearTarget As Action(Of Object) = jjc
    Friend Shared Handler As Action(Of Object) = jjc
    Friend Shared ClearHandler As Action(Of Object) = jjc
    Friend Shared PrepareToken As Action(Of Object) = RegisterHandler

    ''' <summary>
    ''' Each of the ten Subs here only calls slot(a), so the delegate passed decides the action, not
    ''' the Sub's name: Clear(ped, jjc) calls Detach. A Nothing slot throws NullReferenceException,
    ''' and any exception raised by the slot reaches the caller.
    ''' </summary>
    Friend Shared Sub Clean(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Clear(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Invoke(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Prepare(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Refresh(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Register(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Release(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Remove(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Run(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub jjg(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub
End Class
