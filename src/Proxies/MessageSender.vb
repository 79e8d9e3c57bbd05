''' <summary>Calls of the form (Object).</summary>
Friend NotInheritable Class MessageSender
    ''' <summary>
    ''' CType to Entity throws InvalidCastException on a non-Entity argument, and Nothing fails at
    ''' the Delete call. The fields ibv, SendFn, Release and RemoveToken reuse this delegate.
    ''' </summary>
    Friend Shared DeleteHandler As Action(Of Object) = Sub(a) CType(a, GTA.Entity).Delete()
    ''' <summary>
    ''' Releases the entity with MarkAsNoLongerNeeded instead of deleting it. Target02, PedAccessor,
    ''' SendHandle and SendTarget alias this delegate.
    ''' </summary>
    Friend Shared SendCall As Action(Of Object) = Sub(a) CType(a, GTA.Entity).MarkAsNoLongerNeeded()
    ''' <summary>
    ''' ibr flushes a StreamWriter and ibs closes one. Close flushes as well, so a separate ibr call
    ''' only matters while the writer stays open.
    ''' </summary>
    Friend Shared ibr As Action(Of Object) = Sub(a) CType(a, IO.StreamWriter).Flush()
    Friend Shared ibs As Action(Of Object) = Sub(a) CType(a, IO.StreamWriter).Close()
    Friend Shared Register As Action(Of Object) = Sub(a) DirectCast(a, Global.Game.Animation.AttackProfile).Register()
    Friend Shared Notify As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).RefreshHandles()
    Friend Shared Show As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost).RestoreSelection()
    Friend Shared Target04 As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript.InteractionModes).toggle()
    ''' <summary>
    ''' The branch depends on the shared MenuHandle, not on the argument. In multi-select mode the
    ''' argument is refreshed as a PedBehaviorScript; otherwise the argument is ignored and the
    ''' menu's selection is restored. MenuHandle is read in both branches, so it must be a
    ''' ScriptHost either way.
    ''' </summary>
    Friend Shared Target03 As Action(Of Object) = Sub(a)
                                                         If DirectCast(Global.App.PedBehaviorScript.MenuHandle, Global.Menu.ScriptHost).IsMultiSelect Then
                                                             DirectCast(a, Global.App.PedBehaviorScript).RefreshHandles()
                                                         Else
                                                             DirectCast(Global.App.PedBehaviorScript.MenuHandle, Global.Menu.ScriptHost).RestoreSelection()
                                                         End If
                                                     End Sub
    ''' <summary>
    ''' ActionA, Notify, ScriptTarget, Close and ScriptRoute are separate lambdas with the same
    ''' body, so reassigning one never affects the others.
    ''' </summary>
    Friend Shared ActionA As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).RefreshHandles()
    ''' <summary>
    ''' ActionC, ActionD, MenuAccessor, SecondaryRoute, TertiaryRoute and SendAction copy this
    ''' reference once during type initialisation. A later change to ActionB does not reach them.
    ''' </summary>
    Friend Shared ActionB As Action(Of Object) = Sub(a) DirectCast(a, Global.Menu.ScriptHost).SaveSelection()
    Friend Shared ActionC As Action(Of Object) = ActionB
    Friend Shared ActionD As Action(Of Object) = ActionB
    Friend Shared ActionF As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).ScanFolderFiles()
    Friend Shared icb As Action(Of Object) = Sub(a) CType(a, GTA.Blip).Remove()
    Friend Shared SendRef As Action(Of Object) = Sub(a) CType(a, GTA.WeaponCollection).RemoveAll()
    Friend Shared ScriptTarget As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).RefreshHandles()
    Friend Shared Close As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).RefreshHandles()
    Friend Shared MenuAccessor As Action(Of Object) = ActionB
    Friend Shared SecondaryRoute As Action(Of Object) = ActionB
    Friend Shared TertiaryRoute As Action(Of Object) = ActionB
    Friend Shared ScriptRoute As Action(Of Object) = Sub(a) DirectCast(a, Global.App.PedBehaviorScript).RefreshHandles()
    Friend Shared SendAction As Action(Of Object) = ActionB
    Friend Shared SendSlot As Action(Of Object) = Sub(a) DirectCast(a, PedTracking.PedSystem.Entity2.Element).StoreValue()
    ''' <summary>
    ''' From here on, several fields copy DeleteHandler, Show or SendCall, so these lines must stay
    ''' below those fields; placed above them, they would capture Nothing.
    ''' </summary>
    Friend Shared ibv As Action(Of Object) = DeleteHandler
    Friend Shared Target01 As Action(Of Object) = Show
    Friend Shared Target02 As Action(Of Object) = SendCall
    Friend Shared ActionE As Action(Of Object) = Show
    Friend Shared EntityTarget As Action(Of Object) = Show
    Friend Shared Refresh As Action(Of Object) = Show
    Friend Shared PedAccessor As Action(Of Object) = SendCall
    Friend Shared SendHandle As Action(Of Object) = SendCall
    ' Close (SaveSelection) for a menu or for the menu of a settings table (SessionHandle is an Entity2: PBS.vb resolves it before ActionB)
    Friend Shared PrimaryRoute As Action(Of Object) = Sub(a)
                                                          ' Reassigning the lambda's own parameter leaves the
                                                          ' caller's reference unchanged. If GetHost returns
                                                          ' anything other than a ScriptHost, the cast on the
                                                          ' next line throws InvalidCastException.
                                                          If TypeOf a Is Global.PedTracking.PedSystem.Entity2 Then a = DirectCast(a, Global.PedTracking.PedSystem.Entity2).GetHost()
                                                          DirectCast(a, Global.Menu.ScriptHost).SaveSelection()
                                                      End Sub
    Friend Shared SendFn As Action(Of Object) = DeleteHandler
    Friend Shared Release As Action(Of Object) = DeleteHandler
    Friend Shared SendTarget As Action(Of Object) = SendCall
    Friend Shared RemoveToken As Action(Of Object) = DeleteHandler

    ''' <summary>
    ''' Delete, Invoke, Remove, Run, Send and icf all just apply the given slot. For example,
    ''' Delete(x, SendCall) only releases x and does not delete it.
    ''' </summary>
    Friend Shared Sub Delete(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Invoke(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Remove(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Run(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub Send(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    Friend Shared Sub icf(a As Object, slot As Action(Of Object))
        slot(a)
    End Sub

    ''' <summary>
    ''' This one-argument overload always uses icb to remove a Blip. It reads icb at call time, so
    ''' reassigning icb changes what this method does.
    ''' </summary>
    Friend Shared Sub Remove(a As Object)
        icb(a)
    End Sub
End Class
