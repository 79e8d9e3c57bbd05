' Manages a prop held for a ped and the state checks around it. AttachRagdoll creates the prop
' holder in the shared _prop field, attaches the held entity to the target's right hand, and then
' either links a victim ped to it or ragdolls that victim. ReleaseProp2 hands _prop off and clears
' it. The rest checks elapsed time against _lastCheck, gives candidate states input keys from
' attack entries without reusing a key, reports whether any tracked condition is active, and
' chooses a force setting by entity kind.
Imports GTA
Imports GTA.Math
Imports System.Windows.Forms

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            ''' <summary>
            ''' Returns False when it only creates the holder or when the held entity does not exist
            ''' yet, so callers keep calling it each tick until it returns True.
            ''' </summary>
            Friend Function AttachRagdoll(Optional ByVal victim As Entity = Nothing, Optional ByVal boneId As Bone = Bone.SKEL_Head) As Boolean
                If _prop Is Nothing Then
                    ' The holder is only created here and the call returns at once; the held
                    ' entity is checked on a later call.
                    _prop = New Game.Animation.EntityHolder(CStr(Game.Animation.PropModel), Game.Animation.EntityHolder.TEntType.Props, New Vector3(), New Vector3(), False, 50, Nothing, VehicleSeat.Driver)
                    Return False
                End If

                Dim holder As Game.Animation.EntityHolder = CType(_prop, Game.Animation.EntityHolder)

                If Not EntityChecks.Check(CType(holder.HeldEntity, Entity), EntityChecks.ExistsOp) Then
                    Return False
                End If

                ' An attached prop is detached before the check below, which attaches it to the
                ' target again.
                If ObjectChecks.Check(holder.HeldEntity, ObjectChecks.IsAttachedOp) Then
                    AnimationControl.Apply(holder.HeldEntity, False, AnimationControl.DetachOp)
                End If

                HotkeyBinder.Apply(holder.HeldEntity, 0, HotkeyBinder.ApplyOp)

                If Not EntityFilter.Check(holder.HeldEntity, CType(Target, Entity), EntityFilter.IsAttachedToOp) Then
                    ' The prop goes on the target's right-hand bone with a fixed offset of (0.138,
                    ' 0.129, -0.025) and no rotation. This branch returns before any victim
                    ' handling.
                    EntityLinker.Attach(CType(holder.HeldEntity, Entity), CType(Target, Entity), 0, BoneLookup.GetIndex(Target, Bone.SKEL_R_Hand, BoneLookup.GetIndexOp), New Vector3(0.138F, 0.129F, -0.025F), New Vector3(), False, False, False, True, True, False, EntityLinker.AttachOp)
                    Return True
                End If

                ' With the default victim of Nothing, or a victim that is not a ped, nothing more
                ' happens and the result is still True.
                If EntityChecks.Check(victim, EntityChecks.ExistsOp) AndAlso EntityChecks.Check(victim, EntityChecks.IsPedOp) Then
                    ' When StateOp holds, the victim's chosen bone (the head by default) is linked
                    ' to the held prop. Otherwise the victim is ragdolled with both times set to
                    ' 2000.
                    If EntityChecks.Check(victim, EntityChecks.StateOp) Then
                        PhysicsLinker.Attach(victim, CType(holder.HeldEntity, Entity), BoneLookup.GetIndex(CType(victim, Ped), boneId, BoneLookup.GetIndexOp), 0, New Vector3(), New Vector3(), New Vector3(), False, 0.0, False, False, False, 0, PhysicsLinker.AttachOp)
                    Else
                        PedRagdoll.Apply(CType(victim, Ped), 2000, 2000, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.ApplyOp)
                    End If
                End If

                Return True
            End Function

            ''' <summary>
            ''' When _prop is already Nothing, nothing happens, so repeated calls are harmless.
            ''' </summary>
            Friend Sub ReleaseProp2()
                If _prop IsNot Nothing Then
                    AlertSystem.Apply(_prop, False, AlertSystem.ApplyOp)
                    _prop = Nothing
                End If
            End Sub

            Public Function IsWithinCooldown() As Boolean
                Dim now As Date = Clock.GetTime(Clock.GetTimeOp)
                Dim elapsed As TimeSpan = TimeMath.Subtract(now, _lastCheck, TimeMath.SubtractOp)
                ' The total is compared with 200. For example, a total of 150 returns True and 250
                ' returns False.
                Return TimeSpanMath.Total(elapsed, TimeSpanMath.TotalOp) < 200.0
            End Function

            ''' <summary>
            ''' The first candidate to claim a key keeps it. If A and B both map to F, A gets F and
            ''' B keeps its old InputKey. Keys.None is always accepted, so many states can be
            ''' unbound.
            ''' </summary>
            Public Sub CollectBoundKeys()
                If Not IsActive Then
                    Return
                End If

                Dim boundKeys As New List(Of Keys)

                For Each state As StateBase In Candidates
                    Try
                        Dim entry As Game.Animation.AttackProfile.AttackEntry = EntityLookup.Find(Handle, state.Index, EntityLookup.FindOp)
                        If entry IsNot Nothing Then
                            If entry.BoundKey = Keys.None OrElse Not boundKeys.Contains(entry.BoundKey) Then
                                boundKeys.Add(entry.BoundKey)
                                state.InputKey = entry.BoundKey
                            End If
                        End If
                    Catch ex As Exception
                        ' A failing candidate is reported with its payload and index, and the loop
                        ' goes on to the next one.
                        Notifications.Show(ArrayJoiner.Join(New String() {HashLookup.GetText(54540, HashLookup.TextOp), Converter.Describe(ex, Converter.DescribeOp), HashLookup.GetText(19608, HashLookup.TextOp), CStr(state.Payload), HashLookup.GetText(20766, HashLookup.TextOp), HashLookup.GetText(state.Index, HashLookup.NumberOp)}, ArrayJoiner.JoinOp), True, True, True, "", 0, Notifications.ShowOp)
                    End Try
                Next
            End Sub

            Friend Function HasActiveEntry() As Boolean
                ' Returns True at the first active entry. An empty collection gives False.
                For Each entry As StateBase In _activeEntries
                    If ConditionChecker2.Check(entry, ConditionChecker2.ActiveOp) Then
                        Return True
                    End If
                Next
                Return False
            End Function

            Friend Function HasBlockingFlag() As Boolean
                For Each state As StateBase In AllTargets
                    If ConditionChecker2.Check(state, ConditionChecker2.ActiveOp) Then
                        Return True
                    End If
                Next

                ' These four key checks run only when no target state is active, and they stop at
                ' the first one that is true.
                Return ConditionChecker2.Check(BankKey, ConditionChecker2.BankOp) OrElse
                    ConditionChecker2.Check(ValveKey, ConditionChecker2.ValveOp) OrElse
                    ConditionChecker2.Check(ZoneKey, ConditionChecker2.ZoneOp) OrElse
                    ConditionChecker2.Check(MapKey, ConditionChecker2.MapOp)
            End Function

            Private Sub RefreshEntityFlag(ByVal ent As Entity)
                If Not EntityChecks.Check(ent, EntityChecks.IsPedOp) Then
                    Return
                End If
            End Sub

            ''' <summary>
            ''' Peds get KnockbackForce and any other entity gets PushForce, both read from Config
            ''' as PedSettings.
            ''' </summary>
            Friend Function GetBagValue(ByVal ent As Entity) As Double
                If EntityChecks.Check(ent, EntityChecks.IsPedOp) Then
                    Return CType(Config, PedSettings).KnockbackForce
                End If
                Return CType(Config, PedSettings).PushForce
            End Function

        End Class

    End Class
End Namespace
