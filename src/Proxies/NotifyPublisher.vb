''' <summary>Calls of the form (PedBehaviorScript, ModEntry): a preset is taken, spawned, stopped or cancelled.</summary>
Friend NotInheritable Class NotifyPublisher
    ''' <summary>
    ''' Handler1, PublishRoute and Target01 all attach the entry; Handler2, Handler3 and Handler4
    ''' each call a different PedBehaviorScript method.
    ''' </summary>
    Friend Shared Handler1 As Action(Of Object, Menu2.ModManager.ModEntry) = Sub(s, e) DirectCast(s, App.PedBehaviorScript).AttachTarget(e)
    Friend Shared PublishRoute As Action(Of Object, Menu2.ModManager.ModEntry) = Handler1
    Friend Shared Target01 As Action(Of Object, Menu2.ModManager.ModEntry) = Handler1
    Friend Shared Handler2 As Action(Of Object, Menu2.ModManager.ModEntry) = Sub(s, e) DirectCast(s, App.PedBehaviorScript).StopGrabbing(e)
    Friend Shared Handler3 As Action(Of Object, Menu2.ModManager.ModEntry) = Sub(s, e) DirectCast(s, App.PedBehaviorScript).StartGrabbing(e)
    Friend Shared Handler4 As Action(Of Object, Menu2.ModManager.ModEntry) = Sub(s, e) DirectCast(s, App.PedBehaviorScript).CancelGrab(e)

    ''' <summary>
    ''' Run and Publish both call slot(script, entry), so the slot picked decides the action; script
    ''' is cast inside the slot, so an object that is not a PedBehaviorScript throws there.
    ''' </summary>
    Friend Shared Sub Run(script As Object, entry As Menu2.ModManager.ModEntry, slot As Action(Of Object, Menu2.ModManager.ModEntry))
        slot(script, entry)
    End Sub

    Friend Shared Sub Publish(script As Object, entry As Menu2.ModManager.ModEntry, slot As Action(Of Object, Menu2.ModManager.ModEntry))
        slot(script, entry)
    End Sub
End Class
