Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript

        ' List helpers in the style of PedContext's (PBS.56), for BuildEntry and ProcessTransformations.
        Friend Shared Function CountItems(pList As Object) As Integer
            ' The argument is typed Object so a list kept in an Object-typed or late-bound field
            ' can be passed; DirectCast throws InvalidCastException unless it is exactly a List(Of
            ' PedContext), and a Nothing argument fails at Count with NullReferenceException.
            Return DirectCast(pList, List(Of PedContext)).Count
        End Function

        Friend Shared Function GetCount(pList As Object) As Integer
            ' Returns the live count, so a loop by index over the transformation list must read it
            ' again after each removal.
            Return DirectCast(pList, List(Of TTransformationType)).Count
        End Function

        Friend Shared Sub RemoveItemAt(pList As Object, pIndex As Integer)
            ' RemoveAt shifts every later item down one place: removing index 0 from a list of
            ' three moves the old index 1 to 0. Callers that remove while walking should therefore
            ' go from Count - 1 down to 0. An index outside 0 to Count - 1 throws
            ' ArgumentOutOfRangeException.
            DirectCast(pList, List(Of TTransformationType)).RemoveAt(pIndex)
        End Sub

        ' List and particle helpers of the railgun guards (PBS.11) and the grab lists (PBS.13).
        Private Shared Function ContainsHandle(pList As Object, handle As Integer) As Boolean
            ' Matches by the game handle, not by object identity, so two Ped wrappers for the same
            ' game ped count as one.
            For Each item As Ped In DirectCast(pList, List(Of Ped))
                If item.Handle = handle Then Return True
            Next
            ' An empty list also ends here.
            Return False
        End Function

        Private Shared Function CountIds(pList As Object) As Integer
            Return DirectCast(pList, List(Of Integer)).Count
        End Function

        Private Shared Sub ClearIds(pList As Object)
            ' Clears the list in place, so every field holding the same reference sees it empty.
            DirectCast(pList, List(Of Integer)).Clear()
        End Sub

        Private Shared Function CountPeds(pList As Object) As Integer
            Return DirectCast(pList, List(Of Ped)).Count
        End Function

        Private Shared Function CountMarkers(pList As Object) As Integer
            Return DirectCast(pList, List(Of Bootstrap)).Count
        End Function

        Private Shared Sub RemoveMarkerAt(pList As Object, pIndex As Integer)
            ' Like RemoveItemAt, this shifts the markers after pIndex down by one.
            DirectCast(pList, List(Of Bootstrap)).RemoveAt(pIndex)
        End Sub

        Private Shared Function CountTrackers(pList As Object) As Integer
            Return DirectCast(pList, List(Of AttackState)).Count
        End Function

        Private Shared Sub RemoveTracker(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of AttackState)).RemoveAt(pIndex)
        End Sub

        Private Shared Function GetSnapshotCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of PedContext.ActionQueueEntry)).Count
        End Function

        Private Shared Sub StartBoneParticle(entity As Entity, boneId As Integer, effect As String, asset As String, offset As Vector3, rotation As Vector3, scale As Double, alpha As Double, duration As Integer, owner As Entity, startAlpha As Double, endAlpha As Double, stopWithOwner As Boolean)
            ' Passes every argument through unchanged and in the same order, adding no existence
            ' check on entity or owner.
            Global.Game.Animation.StartLoopedEffectOnBone(entity, boneId, effect, asset, offset, rotation, scale, alpha, duration, owner, startAlpha, endAlpha, stopWithOwner)
        End Sub

        Private Shared Function LastParticleHandle() As Integer
            Return HandleFactory.jfi(HandleFactory.jfe)
        End Function

        Private Shared Sub SetParticleColour(handle As Integer, r As Double, g As Double, b As Double)
            ParticleRenderer.jfk(handle, r, g, b, ParticleRenderer.jfj)
        End Sub

        Private Shared Sub RemoveParticle(handle As Integer)
            Global.Game.Animation.RemoveEffect(handle)
        End Sub
        ''' <summary>
        ''' The script's keys (HandleKeyPress, while no selection is pending) drive the main menu; a
        ''' selected preset row (its payload is the ModEntry) is taken on as the player's character,
        ''' as its Ctrl + hot key does (the held one again drops it).
        ''' </summary>
        Friend Sub DispatchMenuKey(key As System.Windows.Forms.Keys)
            Dim host As Menu.ScriptHost = DirectCast(MenuHandle, Menu.ScriptHost)
            ' Only a selectItem result acts here; for any other result, HandleKey's own handling
            ' is the only effect of the key.
            If host.HandleKey(key) = Menu.ScriptHost.menuResult.selectItem Then
                ' TryCast yields Nothing when a row's payload is not a ModEntry, so a row added
                ' without a preset payload is ignored here instead of throwing.
                Dim entry As Menu2.ModManager.ModEntry = TryCast(host.GetSelectedOption().Payload, Menu2.ModManager.ModEntry)
                If entry IsNot Nothing Then
                    TryGrabEntity(entry)
                End If
            End If
        End Sub

        ' List helpers of OnTick's sweeps (PBS.9).
        Private Shared Function CountConvoyMembers(pList As Object) As Integer
            ' The sweep helpers below use the same Object-typed casts, so passing the wrong list
            ' type throws InvalidCastException rather than returning 0.
            Return DirectCast(pList, List(Of ConvoyMember)).Count
        End Function

        Private Shared Function CountGroupSlots(pList As Object) As Integer
            Return DirectCast(pList, List(Of GroupSlot)).Count
        End Function

        Private Shared Sub RemoveGroupSlot(pList As Object, pIndex As Integer)
            ' An index read before this call stays valid only for the slots that came before the
            ' removed one.
            DirectCast(pList, List(Of GroupSlot)).RemoveAt(pIndex)
        End Sub

        Private Shared Function CountItemChanges(pList As Object) As Integer
            Return DirectCast(pList, List(Of PedContext.DecalEffect)).Count
        End Function

        Private Shared Sub RemoveItemChange(pList As Object, pIndex As Integer)
            ' Removes the entry from the list only; it does not undo any effect the entry has
            ' already applied.
            DirectCast(pList, List(Of PedContext.DecalEffect)).RemoveAt(pIndex)
        End Sub

        Private Shared Function CountRouteWaypoints(pList As Object) As Integer
            Return DirectCast(pList, List(Of RouteWaypoint)).Count
        End Function

        Private Shared Sub RemoveRouteWaypoint(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of RouteWaypoint)).RemoveAt(pIndex)
        End Sub

        Private Shared Sub RemoveSavedTarget(pList As Object, pIndex As Integer)
            ' pIndex must lie in 0 to Count - 1 of the saved-target list.
            DirectCast(pList, List(Of SavedTarget)).RemoveAt(pIndex)
        End Sub

        Private Shared Function CountPedActions(pList As Object) As Integer
            Return DirectCast(pList, List(Of LightPulse)).Count
        End Function

        Private Shared Sub RemoveArchivedItem(pList As Object, pIndex As Integer)
            ' Drops the context from this list only; the PedContext object and any other reference
            ' to it are left unchanged.
            DirectCast(pList, List(Of PedContext)).RemoveAt(pIndex)
        End Sub
    End Class
End Namespace
