' Splits or pairs tracked peds and tears down their attachments. PedState.ConfigureRagdoll takes a
' state whose body part is unset or pelvis, reuses or spawns a second ped of the same model, and
' links the two peds. For a full-body state it turns this state into the upper half and a new
' state into the lower half, attached facing the other way. Both peds are then ragdolled and given
' timers; the new state is queued on the owning PedBodyParts in _pendingStates, and the pair is
' optionally recorded in _attachedPeds. BoneAttachment holds a parent, child and target entity:
' AttachToBone fixes the child to the parent's head bone, ProcessEntityStates stops animations,
' and remove hands each existing entity to MessageSender.Remove, sparing the player's character
' for parent and target.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace PedTracking
    Partial Public Class PedSystem

        Partial Public Class LimbState

            Partial Public Class PedBodyParts

                Partial Friend Class PedState

                    ''' <summary>
                    ''' Hands PrimaryEntity to MessageSender.Remove only when it still exists and is
                    ''' not the player's current character, so calling this on a state that wraps
                    ''' the player leaves that ped in place. Any exception is logged and followed by
                    ''' Diagnostics2.Pause instead of being rethrown, so callers get no sign of
                    ''' whether removal happened.
                    ''' </summary>
                    Public Sub remove()
                        Try
                            If EntityChecks.Exists(CType(PrimaryEntity, Entity), EntityChecks.ExistsToken) AndAlso Not EntityComparer.AreSame(CType(PrimaryEntity, Entity), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerToken), ModelLookup.CharacterToken), EntityComparer.AreSameToken) Then
                                MessageSender.Remove(PrimaryEntity, MessageSender.RemoveToken)
                            End If
                        Catch ex As Exception
                            ErrorLogger.Log(ex, ErrorLogger.LogToken)
                            Diagnostics2.Pause(Diagnostics2.PauseToken)
                        End Try
                    End Sub

                    ''' <summary>
                    ''' Passes the handle and both bone values to Holder36.Invoke, then marks the
                    ''' owning PedBodyParts as pending when the handle belongs to the player's
                    ''' character. Returns True when both steps ran. Returns False after logging and
                    ''' pausing on an exception, in which case the pending flag may not have been
                    ''' set.
                    ''' </summary>
                    Private Function ApplyRagdollEffect(ByVal pedHandle As Integer, ByVal firstBone As Integer, ByVal secondBone As Integer) As Boolean
                        Dim result As Boolean
                        Try
                            Holder36.Invoke(pedHandle, firstBone, secondBone, Holder36.Holder36Slot02)

                            ' The player's handle is looked up fresh on each call, so a ped that
                            ' is no longer the player's character does not set the flag.
                            If pedHandle = EntityKeys.GetHandle(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerToken), ModelLookup.CharacterToken), EntityKeys.HandleToken) Then
                                CType(_owner, PedBodyParts)._isPending = True
                            End If

                            result = True
                        Catch ex As Exception
                            ErrorLogger.Log(ex, ErrorLogger.LogToken)
                            result = False
                            Diagnostics2.Pause(Diagnostics2.PauseToken)
                        End Try
                        Return result
                    End Function

                    ''' <summary>
                    ''' Returns the second ped of the pair, or Nothing when the body part does not
                    ''' qualify or no second ped exists after the spawn attempt. When attach is
                    ''' True, both peds are also appended to the owner's _attachedPeds.
                    ''' </summary>
                    Public Function ConfigureRagdoll(ByVal attach As Boolean) As Ped
                        ' Only a body part whose integer value is zero, or pelvis, goes on; any
                        ' other value returns Nothing at once without touching either ped.
                        If CInt(BodyPart) = 0 OrElse BodyPart = TBodyPart.pelvis Then
                            ' An existing SecondaryPed is reused, so repeated calls pair with the
                            ' same ped instead of spawning again. Only when it is missing is a new
                            ' ped of PrimaryEntity's model spawned at the Geometry.Offset position
                            ' built from 15.0 and 15.0, followed by a zero-length wait.
                            If Not EntityChecks.Exists(CType(SecondaryPed, Entity), EntityChecks.ExistsToken) Then
                                SecondaryPed = Placement.Spawn(ModelLoader2.GetModel(PrimaryEntity, ModelLoader2.ModelToken), Geometry.Offset(15.0, 15.0, True, Geometry.OffsetToken), Placement.SpawnToken)
                                Delays.Wait(0, Delays.WaitToken)
                            End If

                            ' Existence is checked again because the spawn may have produced
                            ' nothing; in that case the method returns Nothing and neither ped is
                            ' changed.
                            If EntityChecks.Exists(CType(SecondaryPed, Entity), EntityChecks.ExistsToken) Then
                                ' The new state wraps SecondaryPed under the same owner. It is
                                ' queued at the end whether or not the full-body split below runs,
                                ' but only the split gives it a body part.
                                Dim newState As New PedState(CType(SecondaryPed, Ped), CType(_owner, PedBodyParts))

                                ' Native call keyed by a fixed hash that takes PrimaryEntity and
                                ' then SecondaryPed; its result is discarded.
                                [Function].Call(Of Ped)(CType(&HE952D6431689AD9AUL, Hash), New InputArgument() {NativeArgs.FromPed(CType(PrimaryEntity, Ped), NativeArgs.FromPedToken), NativeArgs.FromPed(CType(SecondaryPed, Ped), NativeArgs.FromPedToken)})

                                ' Tasks are cleared on both peds before any ragdoll, attach or
                                ' effect step below.
                                PedTasks2.Clear(CType(SecondaryPed, Ped), PedTasks2.ClearToken)
                                PedTasks2.Clear(CType(PrimaryEntity, Ped), PedTasks2.ClearToken)

                                Holder30.Invoke(SecondaryPed, True, Holder30.Holder30Slot14)
                                Holder30.Invoke(PrimaryEntity, True, Holder30.Holder30Slot14)

                                ' The same collision call between the two peds is made again just
                                ' before the attach in the full-body branch.
                                CollisionRules.SetNoCollision(CType(SecondaryPed, Entity), CType(PrimaryEntity, Entity), False, CollisionRules.SetNoCollisionToken)

                                ' Full-body split: this state becomes the upper half and newState
                                ' the lower half. Flagged decides which ped receives which bone
                                ' pair, and the effect rotation follows that choice. The ped given
                                ' 0 and 57597 gets its three effects at -90 on Y, while the ped
                                ' given 24816 and 56604 gets them at +90. With Flagged False,
                                ' SecondaryPed gets 24816/56604 and +90 and PrimaryEntity gets
                                ' 0/57597 and -90; Flagged True swaps both.
                                If BodyPart = TBodyPart.fullBody Then
                                    BodyPart = TBodyPart.upper

                                    If Not Flagged Then
                                        RagdollRelay.Apply(Me, EntityKeys.GetHandle(SecondaryPed, EntityKeys.HandleToken), 24816, 56604, RagdollRelay.ApplyToken)
                                        RagdollRelay.Apply(Me, EntityKeys.GetHandle(PrimaryEntity, EntityKeys.HandleToken), 0, 57597, RagdollRelay.ApplyToken)

                                        ' Each ped gets the same triple of looked-up effect names
                                        ' at 23553 with zero offset. The middle effect of each
                                        ' triple passes 2.0 where the other two pass 1.0.
                                        EffectSpawner2.Spawn(CType(PrimaryEntity, Entity), 23553, HashLookup.GetText(98158, HashLookup.TextToken), HashLookup.GetText(12640, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, -90F, 0F), 1.0, 1.0, EffectSpawner2.SpawnToken)
                                        EffectSpawner2.Spawn(CType(PrimaryEntity, Entity), 23553, HashLookup.GetText(98200, HashLookup.TextToken), HashLookup.GetText(12668, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, -90F, 0F), 2.0, 1.0, EffectSpawner2.SpawnToken)
                                        EffectSpawner2.Spawn(CType(PrimaryEntity, Entity), 23553, HashLookup.GetText(54614, HashLookup.TextToken), HashLookup.GetText(20754, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, -90F, 0F), 1.0, 1.0, EffectSpawner2.SpawnToken)
                                        EffectSpawner2.Spawn(CType(SecondaryPed, Entity), 23553, HashLookup.GetText(98158, HashLookup.TextToken), HashLookup.GetText(12640, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, 90F, 0F), 1.0, 1.0, EffectSpawner2.SpawnToken)
                                        EffectSpawner2.Spawn(CType(SecondaryPed, Entity), 23553, HashLookup.GetText(98200, HashLookup.TextToken), HashLookup.GetText(12668, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, 90F, 0F), 2.0, 1.0, EffectSpawner2.SpawnToken)
                                        EffectSpawner2.Spawn(CType(SecondaryPed, Entity), 23553, HashLookup.GetText(54614, HashLookup.TextToken), HashLookup.GetText(20754, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, 90F, 0F), 1.0, 1.0, EffectSpawner2.SpawnToken)
                                    Else
                                        RagdollRelay.Apply(Me, EntityKeys.GetHandle(PrimaryEntity, EntityKeys.HandleToken), 24816, 56604, RagdollRelay.ApplyToken)
                                        RagdollRelay.Apply(Me, EntityKeys.GetHandle(SecondaryPed, EntityKeys.HandleToken), 0, 57597, RagdollRelay.ApplyToken)

                                        EffectSpawner2.Spawn(CType(SecondaryPed, Entity), 23553, HashLookup.GetText(98158, HashLookup.TextToken), HashLookup.GetText(12640, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, -90F, 0F), 1.0, 1.0, EffectSpawner2.SpawnToken)
                                        EffectSpawner2.Spawn(CType(SecondaryPed, Entity), 23553, HashLookup.GetText(98200, HashLookup.TextToken), HashLookup.GetText(12668, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, -90F, 0F), 2.0, 1.0, EffectSpawner2.SpawnToken)
                                        EffectSpawner2.Spawn(CType(SecondaryPed, Entity), 23553, HashLookup.GetText(54614, HashLookup.TextToken), HashLookup.GetText(20754, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, -90F, 0F), 1.0, 1.0, EffectSpawner2.SpawnToken)
                                        EffectSpawner2.Spawn(CType(PrimaryEntity, Entity), 23553, HashLookup.GetText(98158, HashLookup.TextToken), HashLookup.GetText(12640, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, 90F, 0F), 1.0, 1.0, EffectSpawner2.SpawnToken)
                                        EffectSpawner2.Spawn(CType(PrimaryEntity, Entity), 23553, HashLookup.GetText(98200, HashLookup.TextToken), HashLookup.GetText(12668, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, 90F, 0F), 2.0, 1.0, EffectSpawner2.SpawnToken)
                                        EffectSpawner2.Spawn(CType(PrimaryEntity, Entity), 23553, HashLookup.GetText(54614, HashLookup.TextToken), HashLookup.GetText(20754, HashLookup.TextToken), New Vector3(0F, 0F, 0F), New Vector3(0F, 90F, 0F), 1.0, 1.0, EffectSpawner2.SpawnToken)
                                    End If

                                    CollisionRules.SetNoCollision(CType(SecondaryPed, Entity), CType(PrimaryEntity, Entity), False, CollisionRules.SetNoCollisionToken)
                                    ' SecondaryPed is attached to PrimaryEntity at index 0 with no
                                    ' offset and a 180-degree rotation about Z, so the lower half
                                    ' faces opposite the upper half.
                                    EntityAttacher.Attach(SecondaryPed, CType(PrimaryEntity, Entity), 0, New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 180F), EntityAttacher.AttachToken)
                                    newState.BodyPart = TBodyPart.lower
                                End If

                                ' The new state is only appended to the owner's _pendingStates;
                                ' nothing in this method processes it further.
                                CType(_owner, PedBodyParts)._pendingStates.Add(newState)

                                EntityCleanup.Prepare(SecondaryPed, EntityCleanup.PrepareToken)

                                ' Both peds are ragdolled with -1 for the two leading arguments
                                ' and the ragdoll type cast from -666; the secondary ped always
                                ' goes first, as in the calls that follow.
                                PedRagdoll.SetRagdoll(CType(SecondaryPed, Ped), -1, -1, CType(-666, Global.Game.Animation.TRagdollType), True, True, False, PedRagdoll.SetRagdollToken)
                                PedRagdoll.SetRagdoll(CType(PrimaryEntity, Ped), -1, -1, CType(-666, Global.Game.Animation.TRagdollType), True, True, False, PedRagdoll.SetRagdollToken)

                                ' The same four native calls run here and again after
                                ' HotkeyBinder.Bind: two per ped, one of them with a looked-up
                                ' text argument.
                                NativeInvoker.Invoke(CType(8823625181532992711L, Hash), New InputArgument() {NativeArgs.FromPed(CType(SecondaryPed, Ped), NativeArgs.FromPedToken)}, NativeInvoker.InvokeToken)
                                NativeInvoker.Invoke(CType(8823625181532992711L, Hash), New InputArgument() {NativeArgs.FromPed(CType(PrimaryEntity, Ped), NativeArgs.FromPedToken)}, NativeInvoker.InvokeToken)
                                NativeInvoker.Invoke(CType(7818360706947881051L, Hash), New InputArgument() {NativeArgs.FromPed(CType(SecondaryPed, Ped), NativeArgs.FromPedToken), ArgumentFactory.FromText(HashLookup.GetText(98226, HashLookup.TextToken), ArgumentFactory.FromTextToken)}, NativeInvoker.InvokeToken)
                                NativeInvoker.Invoke(CType(7818360706947881051L, Hash), New InputArgument() {NativeArgs.FromPed(CType(PrimaryEntity, Ped), NativeArgs.FromPedToken), ArgumentFactory.FromText(HashLookup.GetText(98226, HashLookup.TextToken), ArgumentFactory.FromTextToken)}, NativeInvoker.InvokeToken)

                                HotkeyBinder.Bind(SecondaryPed, -1, HotkeyBinder.BindToken)
                                HotkeyBinder.Bind(PrimaryEntity, -1, HotkeyBinder.BindToken)

                                NativeInvoker.Invoke(CType(8823625181532992711L, Hash), New InputArgument() {NativeArgs.FromPed(CType(SecondaryPed, Ped), NativeArgs.FromPedToken)}, NativeInvoker.InvokeToken)
                                NativeInvoker.Invoke(CType(8823625181532992711L, Hash), New InputArgument() {NativeArgs.FromPed(CType(PrimaryEntity, Ped), NativeArgs.FromPedToken)}, NativeInvoker.InvokeToken)
                                NativeInvoker.Invoke(CType(7818360706947881051L, Hash), New InputArgument() {NativeArgs.FromPed(CType(SecondaryPed, Ped), NativeArgs.FromPedToken), ArgumentFactory.FromText(HashLookup.GetText(98226, HashLookup.TextToken), ArgumentFactory.FromTextToken)}, NativeInvoker.InvokeToken)
                                NativeInvoker.Invoke(CType(7818360706947881051L, Hash), New InputArgument() {NativeArgs.FromPed(CType(PrimaryEntity, Ped), NativeArgs.FromPedToken), ArgumentFactory.FromText(HashLookup.GetText(98226, HashLookup.TextToken), ArgumentFactory.FromTextToken)}, NativeInvoker.InvokeToken)

                                ' Each ped is scheduled on EntityTimers with 10000 and True, the
                                ' secondary first.
                                EntityTimers.Schedule(CType(SecondaryPed, Entity), 10000, True, EntityTimers.ScheduleToken)
                                EntityTimers.Schedule(CType(PrimaryEntity, Entity), 10000, True, EntityTimers.ScheduleToken)

                                ' The secondary ped is added before the primary, so the pair lands
                                ' as two consecutive entries in that order; with attach False,
                                ' neither ped is tracked there.
                                If attach Then
                                    CType(_owner, PedBodyParts)._attachedPeds.Add(CType(SecondaryPed, Ped))
                                    CType(_owner, PedBodyParts)._attachedPeds.Add(CType(PrimaryEntity, Ped))
                                End If

                                Return CType(SecondaryPed, Ped)
                            Else
                                Return Nothing
                            End If
                        Else
                            Return Nothing
                        End If
                    End Function
                End Class

                Partial Public Class BoneAttachment
                    Private _attachHandle As Object
                    Public AttachedEntity As Object
                    ''' <summary>
                    ''' Host for AttachToBone. remove skips it when it is the player's character,
                    ''' and ProcessEntityStates stops its animations.
                    ''' </summary>
                    Public ParentEntity As Object
                    ''' <summary>
                    ''' Entity fixed to the parent's head bone. remove hands it over whenever it
                    ''' exists, with no check against the player.
                    ''' </summary>
                    Public ChildEntity As Object
                    Private _isActive As Boolean
                    Private _createdAt As DateTime
                    Public IsActive As Boolean
                    ''' <summary>
                    ''' Handled like ParentEntity in remove and ProcessEntityStates, but never
                    ''' attached by this class.
                    ''' </summary>
                    Public TargetEntity As Object
                    Public IsCarrying As Boolean
                    Public AttachOffset As Vector3
                    Public AttachRotation As Vector3

                    ''' <summary>
                    ''' Does nothing unless both parent and child exist. The child goes on the
                    ''' parent's SKEL_Head bone index with offset (0.058, -0.12, 0.012) and zero
                    ''' rotation; of the six flags, only the fifth is True.
                    ''' </summary>
                    Public Sub AttachToBone()
                        If Not EntityChecks.Exists(CType(ParentEntity, Entity), EntityChecks.ExistsToken) OrElse Not EntityChecks.Exists(CType(ChildEntity, Entity), EntityChecks.ExistsToken) Then Return

                        EntityLinker.AttachBone(CType(ParentEntity, Entity), CType(ChildEntity, Entity), BoneIndex.GetIndex(ParentEntity, Bone.SKEL_Head, BoneIndex.GetIndexToken), 0, New Vector3(0.058F, -0.12F, 0.012F), New Vector3(0F, 0F, 0F), False, False, False, False, True, False, EntityLinker.AttachBoneToken)
                    End Sub

                    ''' <summary>
                    ''' Parent, target and child are handled in that order, each in its own Try
                    ''' block, so a failure on one still lets the later ones be removed. Each
                    ''' failure is logged and followed by Diagnostics2.Pause.
                    ''' </summary>
                    Public Sub remove()
                        Try
                            If EntityChecks.Exists(CType(ParentEntity, Entity), EntityChecks.ExistsToken) AndAlso Not EntityComparer.AreSame(CType(ParentEntity, Entity), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerToken), ModelLookup.CharacterToken), EntityComparer.AreSameToken) Then
                                MessageSender.Remove(ParentEntity, MessageSender.RemoveToken)
                            End If
                        Catch ex As Exception
                            ErrorLogger.Log(ex, ErrorLogger.LogToken)
                            Diagnostics2.Pause(Diagnostics2.PauseToken)
                        End Try

                        Try
                            If EntityChecks.Exists(CType(TargetEntity, Entity), EntityChecks.ExistsToken) AndAlso Not EntityComparer.AreSame(CType(TargetEntity, Entity), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerToken), ModelLookup.CharacterToken), EntityComparer.AreSameToken) Then
                                MessageSender.Remove(TargetEntity, MessageSender.RemoveToken)
                            End If
                        Catch ex As Exception
                            ErrorLogger.Log(ex, ErrorLogger.LogToken)
                            Diagnostics2.Pause(Diagnostics2.PauseToken)
                        End Try

                        Try
                            ' Unlike parent and target, the child is not compared with the
                            ' player's character before removal.
                            If EntityChecks.Exists(CType(ChildEntity, Entity), EntityChecks.ExistsToken) Then
                                MessageSender.Remove(ChildEntity, MessageSender.RemoveToken)
                            End If
                        Catch ex As Exception
                            ErrorLogger.Log(ex, ErrorLogger.LogToken)
                            Diagnostics2.Pause(Diagnostics2.PauseToken)
                        End Try
                    End Sub

                    ''' <summary>
                    ''' Stops all animations on the parent and the target when each exists;
                    ''' ChildEntity is left untouched.
                    ''' </summary>
                    Public Sub ProcessEntityStates()
                        If EntityChecks.Exists(CType(ParentEntity, Entity), EntityChecks.ExistsToken) Then
                            AnimationPlayer2.StopAll(ParentEntity, AnimationPlayer2.StopAllToken)
                        End If

                        If EntityChecks.Exists(CType(TargetEntity, Entity), EntityChecks.ExistsToken) Then
                            AnimationPlayer2.StopAll(TargetEntity, AnimationPlayer2.StopAllToken)
                        End If
                    End Sub
                End Class

            End Class

        End Class

    End Class
End Namespace
