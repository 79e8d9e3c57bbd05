''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class StatusFlags
    ''' <summary>
    ''' Each of the first nine fields casts its argument and makes one call. Most of them take
    ''' Incidents; lgv and lgw take ModEntry, lgx takes Ped, and Reset takes GrabController.
    ''' </summary>
    Friend Shared MarkTarget As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).UpdateMaxFlag()
    Friend Shared ResetState As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).InitFlags()
    Friend Shared MarkDone As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).Sync()
    Friend Shared MarkWaiting As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).InitCounters()
    Friend Shared lgh As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost.Incidents).Refresh()
    Friend Shared lgv As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu2.ModManager.ModEntry).RefreshModel()
    Friend Shared lgw As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu2.ModManager.ModEntry).ResetPed()
    ''' <summary>
    ''' CType to Ped, then sets default clothes through the ped's Style.
    ''' </summary>
    Friend Shared lgx As Action(Of Object) = Sub(a) CType(a, GTA.Ped).Style.SetDefaultClothes()
    Friend Shared Reset As Action(Of Object) = Sub(a) DirectCast(a, Global.Grabbing.GrabController).Reset()
    ''' <summary>
    ''' MarkActive, lgf, lgg, lgt and lgp copy delegates declared above them. Moving one of them
    ''' above its source would leave it Nothing.
    ''' </summary>
    Friend Shared MarkActive As Action(Of Object) = MarkTarget
    Friend Shared lgf As Action(Of Object) = MarkWaiting
    Friend Shared lgg As Action(Of Object) = MarkDone
    Friend Shared lgt As Action(Of Object) = lgh
    Friend Shared lgp As Action(Of Object) = ResetState

    ''' <summary>
    ''' Apply, Invoke and lgy are identical; the slot decides which reset or refresh runs.
    ''' </summary>
    Friend Shared Sub Apply(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Invoke(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub lgy(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub
End Class
