''' <summary>Calls of the form (Integer).</summary>
Friend NotInheritable Class Delays
    ''' <summary>
    ''' GTA.Script.Wait yields the running script. Twelve of the twenty fields here are this
    ''' delegate or copies of it, so calls through any of them pause the script.
    ''' </summary>
    Friend Shared PauseTarget As Action(Of Integer) = Sub(a) GTA.Script.Wait(a)
    ''' <summary>
    ''' WaitCall does not wait: it passes a to Incidents.RemoveBoneDraw. WaitSlot is a copy of it.
    ''' </summary>
    Friend Shared WaitCall As Action(Of Integer) = Sub(a) Global.Menu.ScriptHost.Incidents.RemoveBoneDraw(a)
    ''' <summary>
    ''' ihh fades the screen out and ihg fades it back in, with a passed as the fade time.
    ''' </summary>
    Friend Shared ihh As Action(Of Integer) = Sub(a) GTA.Game.FadeScreenOut(a)
    Friend Shared ihg As Action(Of Integer) = Sub(a) GTA.Game.FadeScreenIn(a)
    ''' <summary>
    ''' Removes the effect identified by a; RemoveProxy is a copy of this delegate.
    ''' </summary>
    Friend Shared Target As Action(Of Integer) = Sub(a) Global.Game.Animation.RemoveEffect(a)
    ''' <summary>
    ''' Passes a as the sound id to the STOP_SOUND native; ihj is a copy.
    ''' </summary>
    Friend Shared ReleaseHandle As Action(Of Integer) = Sub(a) GTA.Native.Function.Call(GTA.Native.Hash.STOP_SOUND, a)
    Friend Shared WaitHandler As Action(Of Integer) = PauseTarget
    Friend Shared ihd As Action(Of Integer) = PauseTarget
    Friend Shared ihj As Action(Of Integer) = ReleaseHandle
    Friend Shared Waiter As Action(Of Integer) = PauseTarget
    Friend Shared PauseHandler As Action(Of Integer) = PauseTarget
    Friend Shared PauseAction As Action(Of Integer) = PauseTarget
    Friend Shared Op As Action(Of Integer) = PauseTarget
    Friend Shared Token As Action(Of Integer) = PauseTarget
    Friend Shared WaitSlot As Action(Of Integer) = WaitCall
    Friend Shared Handler As Action(Of Integer) = PauseTarget
    Friend Shared WaitToken As Action(Of Integer) = PauseTarget
    Friend Shared RemoveProxy As Action(Of Integer) = Target
    Friend Shared DefaultTarget As Action(Of Integer) = PauseTarget
    Friend Shared WaitAccessor As Action(Of Integer) = PauseTarget

    ''' <summary>
    ''' All eight subs ignore their own names and call the slot, so Pause(x, ReleaseHandle) stops a
    ''' sound and Wait(x, Target) removes an effect.
    ''' </summary>
    Friend Shared Sub Delay(a As Integer, slot As Action(Of Integer))
        slot(a)
    End Sub

    Friend Shared Sub Invoke(a As Integer, slot As Action(Of Integer))
        slot(a)
    End Sub

    Friend Shared Sub Pause(a As Integer, slot As Action(Of Integer))
        slot(a)
    End Sub

    Friend Shared Sub Release(a As Integer, slot As Action(Of Integer))
        slot(a)
    End Sub

    Friend Shared Sub Remove(a As Integer, slot As Action(Of Integer))
        slot(a)
    End Sub

    Friend Shared Sub Run(a As Integer, slot As Action(Of Integer))
        slot(a)
    End Sub

    Friend Shared Sub Wait(a As Integer, slot As Action(Of Integer))
        slot(a)
    End Sub

    Friend Shared Sub ihm(a As Integer, slot As Action(Of Integer))
        slot(a)
    End Sub
End Class
