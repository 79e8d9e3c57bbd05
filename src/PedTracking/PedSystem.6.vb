' Tracks peds through three shared collections: PedState entries in _pendingStates, BoneAttachment
' entries in Records, and peds and handles in _attachedPeds and _pedHandles. The Track and Add
' methods run guard checks first, then append a new entry. The lookup methods scan those lists in
' insertion order with EntityComparer and return the first match. The shared helpers take untyped
' list objects and cast them to the concrete list type, so a caller passing the wrong list gets an
' InvalidCastException.
Imports GTA
Imports GTA.Math
Imports NIBSHDotNet
Imports GTA.Native

Namespace PedTracking
    Partial Public Class PedSystem
        Partial Public Class LimbState

            Partial Public Class PedBodyParts

                ''' <summary>
                ''' Any exception from Delays is caught and discarded, so a failed call leaves the
                ''' caller with no sign of the failure.
                ''' </summary>
                Public Sub RefreshHandle(handle As Integer)
                    Try
                        Delays.Invoke(handle, Delays.WaitSlot)
                    Catch ex As Exception
                    End Try
                End Sub

                ''' <summary>
                ''' Rejects the ped when the EntityKeys distance value is at or above range. With
                ''' the default 150, a value of 149.9 goes on to ObjectChecks and a value of 150
                ''' returns False.
                ''' </summary>
                Private Function IsWithinRange(ped As Ped, Optional range As Integer = 150) As Boolean
                    If EntityKeys.Invoke(ped, EntityKeys.DistanceSlot) >= range Then Return False
                    Return ObjectChecks.Invoke(ped, ObjectChecks.CheckSlot)
                End Function

                ''' <summary>
                ''' Any exception during the lookup or the check is reported as False, so callers
                ''' cannot tell "not ready" apart from "failed".
                ''' </summary>
                Public Function CheckReady() As Boolean
                    Try
                        Return PathChecks.Invoke(HashLookup.Invoke(98110, HashLookup.TextSlot), PathChecks.CheckSlot)
                    Catch ex As Exception
                        Return False
                    End Try
                End Function

                ''' <summary>
                ''' Returns True once the guards pass, even though the Holder38 outcome goes to
                ''' LastResult rather than to the return value.
                ''' </summary>
                Public Function TrackPed(ped As Ped, Optional secondary As Ped = Nothing, Optional forceNew As Boolean = False, Optional range As Integer = 150, Optional apply As Boolean = True, Optional flagged As Boolean = False) As Boolean
                    ' Cleared first so that every early False return leaves LastResult as Nothing
                    ' rather than a value from an earlier call.
                    LastResult = Nothing
                    ' Tracking proceeds only while IsPaused is set.
                    If Not IsPaused Then Return False
                    If Not Holder04.Invoke(Me, Holder04.Holder04Slot20) Then Return False
                    If Not Holder37.Invoke(Me, ped, range, Holder37.Holder37Slot02) Then Return False
                    If Not EntityChecks.Invoke(ped, EntityChecks.ExistsSlot) Then Return False

                    ' An existing entry matches when the ped is either its primary or its
                    ' secondary ped.
                    Dim state As PedState = FindTargetFor(ped)
                    ' The secondary and flagged arguments only take effect when a new entry is
                    ' created. When an existing entry is reused they are ignored. With forceNew
                    ' the older entry stays in the list ahead of the new one, so FindTargetFor
                    ' keeps returning the older one.
                    If state Is Nothing OrElse forceNew Then
                        state = New PedState(ped, Me)
                        state.SecondaryPed = secondary
                        state.Flagged = flagged
                        _pendingStates.Add(state)
                    End If

                    LastResult = Holder38.Invoke(state, apply, Holder38.Holder38Slot02)
                    Return True
                End Function

                ''' <summary>
                ''' Only EntityFilter guards against repeats here. The _pendingStates list itself is
                ''' not searched before the pelvis entry is added.
                ''' </summary>
                Public Function TrackPelvis(ped As Ped) As Boolean
                    If EntityFilter.Invoke(Me, ped, EntityFilter.TrackedSlot) Then Return False

                    Dim state As New PedState(ped, Me)
                    state.BodyPart = TBodyPart.pelvis
                    _pendingStates.Add(state)
                    Return True
                End Function

                ''' <summary>
                ''' Follows the same native call and handle registration as AddPedWithRecord, and
                ''' additionally marks the record as carrying.
                ''' </summary>
                Public Function TrackPedRecord(ped As Ped) As Boolean
                    If EntityFilter.Invoke(Me, ped, EntityFilter.TrackedSlot) Then Return False

                    NativeInvoker.Invoke(CType(14810779206492172038UL, Hash), New InputArgument() {NativeArgs.Invoke(ped, NativeArgs.ConvertSlot)}, NativeInvoker.CallSlot)
                    HandleRegistry.Invoke(Me, EntityKeys.Invoke(ped, EntityKeys.HandleSlot), 31086, 56604, HandleRegistry.RegisterSlot)

                    Dim record As New BoneAttachment(ped, Me)
                    record.IsCarrying = True
                    Records.Add(record)
                    Return True
                End Function

                Public Function AddPedWithRecord(ped As Ped, keepPed As Boolean) As Boolean
                    If EntityFilter.Invoke(Me, ped, EntityFilter.TrackedSlot) Then Return False

                    NativeInvoker.Invoke(CType(14810779206492172038UL, Hash), New InputArgument() {NativeArgs.Invoke(ped, NativeArgs.ConvertSlot)}, NativeInvoker.CallSlot)
                    HandleRegistry.Invoke(Me, EntityKeys.Invoke(ped, EntityKeys.HandleSlot), 31086, 56604, HandleRegistry.RegisterSlot)

                    Dim record As New BoneAttachment(ped, Me)
                    Records.Add(record)
                    ' Without keepPed only the record is kept, and the ped is not added to
                    ' _attachedPeds.
                    If keepPed Then
                        _attachedPeds.Add(ped)
                    End If
                    Return True
                End Function

                ''' <summary>
                ''' Returns Nothing rather than False when a guard fails or the ped's handle was
                ''' already seen. Callers must therefore null-check the result.
                ''' </summary>
                Public Function GetOrAddRecord(ped As Ped, keepPeds As Boolean) As BoneAttachment
                    If Not IsPaused Then Return Nothing
                    If Not Holder04.Invoke(Me, Holder04.Holder04Slot20) Then Return Nothing
                    If _pedHandles.Contains(EntityKeys.Invoke(ped, EntityKeys.HandleSlot)) Then Return Nothing

                    ' The handle is recorded before the record is built, so a second call for the
                    ' same ped returns Nothing even if this one later fails.
                    _pedHandles.Add(EntityKeys.Invoke(ped, EntityKeys.HandleSlot))
                    Dim record As New BoneAttachment(ped, Me)
                    Records.Add(record)
                    If keepPeds Then
                        _attachedPeds.Add(ped)
                        ' The record's parent is cast to Ped, so a parent that is not a Ped throws
                        ' here after the record has already been added to Records.
                        _attachedPeds.Add(DirectCast(record.ParentEntity, Ped))
                    End If
                    Return record
                End Function

                ''' <summary>
                ''' Succeeds only for peds that appear in _pendingStates as either the primary or
                ''' the secondary ped.
                ''' </summary>
                Public Function IsPed(entity As Entity) As Boolean
                    If Not EntityChecks.Invoke(entity, EntityChecks.IsPedSlot) Then Return False
                    Return FindTargetFor(DirectCast(entity, Ped)) IsNot Nothing
                End Function

                ''' <summary>
                ''' FindSourceFor already selects an entry by its SecondaryPed. The comparison below
                ''' then runs on that same pairing.
                ''' </summary>
                Public Function HasMatchingTarget(ped As Ped) As Boolean
                    Dim state As PedState = FindSourceFor(ped)
                    If state Is Nothing Then Return False
                    Return EntityComparer.Invoke(DirectCast(state.SecondaryPed, Entity), ped, EntityComparer.EqualsSlot)
                End Function

                ''' <summary>
                ''' Returns the first entry in insertion order, so earlier entries take precedence
                ''' when a ped appears in several.
                ''' </summary>
                Private Function FindTargetFor(ped As Ped) As PedState
                    For Each state As PedState In _pendingStates
                        If EntityComparer.Invoke(DirectCast(state.PrimaryEntity, Entity), ped, EntityComparer.EqualsSlot) OrElse EntityComparer.Invoke(DirectCast(state.SecondaryPed, Entity), ped, EntityComparer.EqualsSlot) Then
                            Return state
                        End If
                    Next
                    Return Nothing
                End Function

                ''' <summary>
                ''' Unlike FindTargetFor, this matches only the secondary ped, so a ped tracked only
                ''' as primary gives Nothing.
                ''' </summary>
                Private Function FindSourceFor(ped As Ped) As PedState
                    For Each state As PedState In _pendingStates
                        If EntityComparer.Invoke(DirectCast(state.SecondaryPed, Entity), ped, EntityComparer.EqualsSlot) Then
                            Return state
                        End If
                    Next
                    Return Nothing
                End Function

                ''' <summary>
                ''' Checks only that Holder41 returns a record, without confirming which side of the
                ''' record the entity is on.
                ''' </summary>
                Public Function HasRecordFor(entity As Entity) As Boolean
                    If Not EntityChecks.Invoke(entity, EntityChecks.IsPedSlot) Then Return False
                    Return Holder41.Invoke(Me, DirectCast(entity, Ped), Holder41.Holder41Slot01) IsNot Nothing
                End Function

                Public Function IsTrackedEntity(entity As Entity) As Boolean
                    If Not EntityChecks.Invoke(entity, EntityChecks.IsPedSlot) Then Return False

                    Dim record As BoneAttachment = Holder41.Invoke(Me, DirectCast(entity, Ped), Holder41.Holder41Slot01)
                    If record Is Nothing Then Return False

                    ' Compares against ChildEntity and ParentEntity, whereas FindRecordFor
                    ' compares AttachedEntity and ParentEntity.
                    If EntityComparer.Invoke(DirectCast(record.ChildEntity, Entity), entity, EntityComparer.EqualsSlot) OrElse EntityComparer.Invoke(DirectCast(record.ParentEntity, Entity), entity, EntityComparer.EqualsSlot) Then
                        Return True
                    End If
                    Return False
                End Function

                ''' <summary>
                ''' Scans Records in insertion order and returns the first record whose attached or
                ''' parent entity is the ped.
                ''' </summary>
                Private Function FindRecordFor(ped As Ped) As BoneAttachment
                    For Each record As BoneAttachment In Records
                        If EntityComparer.Invoke(DirectCast(record.AttachedEntity, Entity), ped, EntityComparer.EqualsSlot) OrElse EntityComparer.Invoke(DirectCast(record.ParentEntity, Entity), ped, EntityComparer.EqualsSlot) Then
                            Return record
                        End If
                    Next
                    Return Nothing
                End Function

                ''' <summary>
                ''' The shared helpers below cast their argument directly. RemoveRecordAt and
                ''' RemovePedAt also throw ArgumentOutOfRangeException for an index outside the
                ''' list.
                ''' </summary>
                Friend Shared Function CountRecords(list As Object) As Integer
                    Return DirectCast(list, List(Of BoneAttachment)).Count
                End Function

                Friend Shared Sub RemoveRecordAt(list As Object, index As Integer)
                    DirectCast(list, List(Of BoneAttachment)).RemoveAt(index)
                End Sub

                Friend Shared Sub RemovePedAt(list As Object, index As Integer)
                    DirectCast(list, List(Of Ped)).RemoveAt(index)
                End Sub

                Friend Shared Function CountPeds(list As Object) As Integer
                    Return DirectCast(list, List(Of Ped)).Count
                End Function

                Friend Shared Function CountTargets(list As Object) As Integer
                    Return DirectCast(list, List(Of PedState)).Count
                End Function

                Friend Shared Sub ClearTargets(list As Object)
                    DirectCast(list, List(Of PedState)).Clear()
                End Sub

                Friend Shared Sub ClearRecords(list As Object)
                    DirectCast(list, List(Of BoneAttachment)).Clear()
                End Sub

                Partial Friend Class PedState
                    ''' <summary>
                    ''' Held as Object and cast to Entity at each comparison.
                    ''' </summary>
                    Public PrimaryEntity As Object
                    Public BodyPart As TBodyPart
                    ''' <summary>
                    ''' Set to the owning instance passed to the constructor in TrackPed and
                    ''' TrackPelvis.
                    ''' </summary>
                    Private _owner As Object
                    Public SecondaryPed As Object
                    Public Flagged As Boolean
                End Class

            End Class

        End Class
    End Class
End Namespace
