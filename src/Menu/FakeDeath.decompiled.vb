' Builds a paired ragdoll effect from a PedEntry. It copies the primary ped's appearance onto a
' secondary ped, spawning one near the player if needed. For a full-body hit it splits the pair
' into upper and lower halves joined by bones and effects, then ragdolls both peds and records the
' new entry in the owning PedEffects group. BodyHit manages an attachee fixed to a host's head:
' attaching it, releasing the animations of the host and target, and deleting the entities while
' sparing the player's ped. Every entity is checked with EntityChecks.Exists before it is used.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Menu
    Partial Public Class ScriptHost
        Partial Public Class Incidents
            Partial Public Class PedEffects

                Partial Friend Class PedEntry

                    ''' <summary>
                    ''' Returns the secondary ped on success, or Nothing when the body part is not
                    ''' eligible or no secondary ped exists after the spawn attempt. When trackPeds
                    ''' is True, both peds are also added to the group's detected list.
                    ''' </summary>
                    Public Function ApplyRagdollEffects(ByVal trackPeds As Boolean) As Ped
                        ' Only a BodyPart of 0 or pelvis continues. Any other value returns
                        ' Nothing before anything is spawned or changed.
                        Dim canApply As Boolean = BodyPart = 0 OrElse BodyPart = TBodyPart.pelvis
                        If Not canApply Then
                            Return Nothing
                        End If

                        ' An existing secondary ped is reused. Otherwise a new one is spawned with
                        ' the primary ped's model at a position from PositionNearPlayer, followed
                        ' by a zero-length wait.
                        If Not EntityChecks.Exists(CType(SecondaryPed, Entity), EntityChecks.ExistsHandler) Then
                            SecondaryPed = Placement.SpawnPed(ModelLoader2.GetModel(PrimaryPed, ModelLoader2.GetModelHandler), Geometry.PositionNearPlayer(15.0, 15.0, True, Geometry.PositionNearPlayerHandler), Placement.SpawnPedHandler)
                            Delays.Wait(0, Delays.WaitHandler)
                        End If

                        ' The spawn can leave no valid ped, so this second check keeps every later
                        ' call from receiving a missing entity.
                        If Not EntityChecks.Exists(CType(SecondaryPed, Entity), EntityChecks.ExistsHandler) Then
                            Return Nothing
                        End If

                        ' The entry for the secondary ped is created before the full-body branch
                        ' so that branch can mark it as the lower half while this entry becomes
                        ' the upper half.
                        Dim entry As New PedEntry(CType(SecondaryPed, Ped), CType(_group, PedEffects))
                        ' CLONE_PED_TO_TARGET copies the primary ped's look onto the secondary, so
                        ' the two read as one body.
                        [Function].Call(Of Ped)(Hash.CLONE_PED_TO_TARGET, New InputArgument() {NativeArgs.FromPed(CType(PrimaryPed, Ped), NativeArgs.FromPedHandler), NativeArgs.FromPed(CType(SecondaryPed, Ped), NativeArgs.FromPedHandler)})
                        ' Both peds have their tasks cleared before the ragdoll starts at the end
                        ' of the method.
                        PedTasks2.ClearAll(CType(SecondaryPed, Ped), PedTasks2.ClearAllHandler)
                        PedTasks2.ClearAll(CType(PrimaryPed, Ped), PedTasks2.ClearAllHandler)
                        ' The same flag slot is set on both peds.
                        Holder30.SetFlag(SecondaryPed, True, Holder30.Holder30Slot14)
                        Holder30.SetFlag(PrimaryPed, True, Holder30.Holder30Slot14)
                        ' Collision between the two peds is turned off, so the overlapping pair
                        ' does not push itself apart.
                        CollisionRules.SetCollision(CType(SecondaryPed, Entity), CType(PrimaryPed, Entity), False, CollisionRules.SetCollisionHandler)

                        ' A full-body hit is split in two: this entry becomes upper and the new
                        ' entry lower. IsActive picks which ped receives which pair of bone links
                        ' and which ped carries the -90 and the +90 effect rotation.
                        If BodyPart = TBodyPart.fullBody Then
                            BodyPart = TBodyPart.upper
                            If IsActive Then
                                ' When active, the primary ped is linked with bones 24816 and
                                ' 56604 and the secondary ped with 0 and 57597. The three effects
                                ' go on bone 23553 of the secondary ped with a -90 Y rotation,
                                ' then the same three go on the primary ped with +90, so the two
                                ' sets face opposite ways.
                                BoneLinks.Link(Me, EntityKeys.GetKey(PrimaryPed, EntityKeys.GetKeyHandler), 24816, 56604, BoneLinks.LinkHandler)
                                BoneLinks.Link(Me, EntityKeys.GetKey(SecondaryPed, EntityKeys.GetKeyHandler), 0, 57597, BoneLinks.LinkHandler)
                                EffectSpawner2.SpawnOnBone(CType(SecondaryPed, Entity), 23553, HashLookup.GetString(98158, HashLookup.Table), HashLookup.GetString(12640, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, -90.0F, 0F), 1.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                                EffectSpawner2.SpawnOnBone(CType(SecondaryPed, Entity), 23553, HashLookup.GetString(98200, HashLookup.Table), HashLookup.GetString(12668, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, -90.0F, 0F), 2.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                                EffectSpawner2.SpawnOnBone(CType(SecondaryPed, Entity), 23553, HashLookup.GetString(54614, HashLookup.Table), HashLookup.GetString(20754, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, -90.0F, 0F), 1.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                                EffectSpawner2.SpawnOnBone(CType(PrimaryPed, Entity), 23553, HashLookup.GetString(98158, HashLookup.Table), HashLookup.GetString(12640, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, 90.0F, 0F), 1.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                                EffectSpawner2.SpawnOnBone(CType(PrimaryPed, Entity), 23553, HashLookup.GetString(98200, HashLookup.Table), HashLookup.GetString(12668, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, 90.0F, 0F), 2.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                                EffectSpawner2.SpawnOnBone(CType(PrimaryPed, Entity), 23553, HashLookup.GetString(54614, HashLookup.Table), HashLookup.GetString(20754, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, 90.0F, 0F), 1.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                            Else
                                ' This is a mirror of the active branch with the roles swapped.
                                ' The secondary ped takes the 24816/56604 link and the primary ped
                                ' takes the 0/57597 link. The -90 effects go on the primary ped
                                ' and the +90 effects on the secondary ped.
                                BoneLinks.Link(Me, EntityKeys.GetKey(SecondaryPed, EntityKeys.GetKeyHandler), 24816, 56604, BoneLinks.LinkHandler)
                                BoneLinks.Link(Me, EntityKeys.GetKey(PrimaryPed, EntityKeys.GetKeyHandler), 0, 57597, BoneLinks.LinkHandler)
                                EffectSpawner2.SpawnOnBone(CType(PrimaryPed, Entity), 23553, HashLookup.GetString(98158, HashLookup.Table), HashLookup.GetString(12640, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, -90.0F, 0F), 1.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                                EffectSpawner2.SpawnOnBone(CType(PrimaryPed, Entity), 23553, HashLookup.GetString(98200, HashLookup.Table), HashLookup.GetString(12668, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, -90.0F, 0F), 2.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                                EffectSpawner2.SpawnOnBone(CType(PrimaryPed, Entity), 23553, HashLookup.GetString(54614, HashLookup.Table), HashLookup.GetString(20754, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, -90.0F, 0F), 1.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                                EffectSpawner2.SpawnOnBone(CType(SecondaryPed, Entity), 23553, HashLookup.GetString(98158, HashLookup.Table), HashLookup.GetString(12640, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, 90.0F, 0F), 1.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                                EffectSpawner2.SpawnOnBone(CType(SecondaryPed, Entity), 23553, HashLookup.GetString(98200, HashLookup.Table), HashLookup.GetString(12668, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, 90.0F, 0F), 2.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                                EffectSpawner2.SpawnOnBone(CType(SecondaryPed, Entity), 23553, HashLookup.GetString(54614, HashLookup.Table), HashLookup.GetString(20754, HashLookup.Table), New Vector3(0F, 0F, 0F), New Vector3(0F, 90.0F, 0F), 1.0, 1.0, EffectSpawner2.SpawnOnBoneHandler)
                            End If
                            ' Collision is turned off again after the links and effects. The
                            ' secondary ped is then attached to the primary at bone 0 with a 180
                            ' degree yaw, so it faces the opposite way.
                            CollisionRules.SetCollision(CType(SecondaryPed, Entity), CType(PrimaryPed, Entity), False, CollisionRules.SetCollisionHandler)
                            EntityAttacher.Attach(SecondaryPed, CType(PrimaryPed, Entity), 0, New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 180.0F), EntityAttacher.AttachHandler)
                            ' The new entry is the lower half, pairing with this entry's upper
                            ' value set above.
                            entry.BodyPart = TBodyPart.lower
                        End If

                        ' The entry joins the group's list whether or not the full-body branch
                        ' ran. In the other case it keeps whatever BodyPart its constructor gave
                        ' it.
                        CType(_group, PedEffects)._entries.Add(entry)

                        ' Only the secondary ped is registered for cleanup here, and the primary
                        ' ped is not.
                        EntityCleanup.Register(SecondaryPed, EntityCleanup.RegisterHandler)
                        ' Both peds are ragdolled with the same arguments: durations of -1 and a
                        ' ragdoll type cast from -666.
                        PedRagdoll.Start(CType(SecondaryPed, Ped), -1, -1, CType(-666, Global.Game.Animation.TRagdollType), True, True, False, PedRagdoll.StartHandler)
                        PedRagdoll.Start(CType(PrimaryPed, Ped), -1, -1, CType(-666, Global.Game.Animation.TRagdollType), True, True, False, PedRagdoll.StartHandler)
                        ' The same two natives are applied to each ped twice, once here and again
                        ' after the hotkey bindings, both times with the same looked-up string.
                        NativeInvoker.Invoke(CType(8823625181532992711UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(SecondaryPed, Ped), NativeArgs.FromPedHandler)}, NativeInvoker.InvokeHandler)
                        NativeInvoker.Invoke(CType(8823625181532992711UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(PrimaryPed, Ped), NativeArgs.FromPedHandler)}, NativeInvoker.InvokeHandler)
                        NativeInvoker.Invoke(CType(7818360706947881051UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(SecondaryPed, Ped), NativeArgs.FromPedHandler), NativeStrings.FromString(HashLookup.GetString(98226, HashLookup.Table), NativeStrings.FromStringHandler)}, NativeInvoker.InvokeHandler)
                        NativeInvoker.Invoke(CType(7818360706947881051UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(PrimaryPed, Ped), NativeArgs.FromPedHandler), NativeStrings.FromString(HashLookup.GetString(98226, HashLookup.Table), NativeStrings.FromStringHandler)}, NativeInvoker.InvokeHandler)
                        ' Both peds are bound with -1, between the two rounds of native calls.
                        HotkeyBinder.Bind(SecondaryPed, -1, HotkeyBinder.BindHandler)
                        HotkeyBinder.Bind(PrimaryPed, -1, HotkeyBinder.BindHandler)
                        NativeInvoker.Invoke(CType(8823625181532992711UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(SecondaryPed, Ped), NativeArgs.FromPedHandler)}, NativeInvoker.InvokeHandler)
                        NativeInvoker.Invoke(CType(8823625181532992711UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(PrimaryPed, Ped), NativeArgs.FromPedHandler)}, NativeInvoker.InvokeHandler)
                        NativeInvoker.Invoke(CType(7818360706947881051UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(SecondaryPed, Ped), NativeArgs.FromPedHandler), NativeStrings.FromString(HashLookup.GetString(98226, HashLookup.Table), NativeStrings.FromStringHandler)}, NativeInvoker.InvokeHandler)
                        NativeInvoker.Invoke(CType(7818360706947881051UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(PrimaryPed, Ped), NativeArgs.FromPedHandler), NativeStrings.FromString(HashLookup.GetString(98226, HashLookup.Table), NativeStrings.FromStringHandler)}, NativeInvoker.InvokeHandler)
                        ' Both peds receive the same schedule of 10000 with the flag set to True.
                        EntityTimers.Schedule(CType(SecondaryPed, Entity), 10000, True, EntityTimers.ScheduleHandler)
                        EntityTimers.Schedule(CType(PrimaryPed, Entity), 10000, True, EntityTimers.ScheduleHandler)

                        ' With trackPeds False, neither ped enters _detectedPeds. With True, the
                        ' secondary ped is added before the primary.
                        If trackPeds Then
                            CType(_group, PedEffects)._detectedPeds.Add(CType(SecondaryPed, Ped))
                            CType(_group, PedEffects)._detectedPeds.Add(CType(PrimaryPed, Ped))
                        End If

                        ' The secondary ped is returned whether or not the full-body branch ran.
                        Return CType(SecondaryPed, Ped)
                    End Function
                End Class

                Partial Public Class BodyHit

                    ''' <summary>
                    ''' Attaches Attachee to the head bone of Host at a fixed small offset of
                    ''' (0.058, -0.12, 0.012) with zero rotation. Nothing happens if either entity
                    ''' is missing.
                    ''' </summary>
                    Public Sub AttachToBone()
                        Dim missing As Boolean = Not EntityChecks.Exists(CType(Host, Entity), EntityChecks.ExistsHandler) OrElse Not EntityChecks.Exists(CType(Attachee, Entity), EntityChecks.ExistsHandler)
                        If missing Then
                            Return
                        End If
                        EntityLinker.Attach(CType(Host, Entity), CType(Attachee, Entity), BoneLookup.GetIndex(Host, Bone.SKEL_Head, BoneLookup.GetIndexHandler), 0, New Vector3(0.058F, -0.12F, 0.012F), New Vector3(0F, 0F, 0F), False, False, False, False, True, False, EntityLinker.AttachHandler)
                    End Sub

                    ''' <summary>
                    ''' Deletes Host and Target unless either one is the player's ped, and deletes
                    ''' Attachee whenever it exists. Each deletion has its own Try block, so an
                    ''' exception on one does not stop the others, and all exceptions are discarded.
                    ''' </summary>
                    Public Sub remove()
                        Try
                            ' The player's ped is resolved through ModelLookup on every call and
                            ' compared with Host, so the player is never deleted here.
                            If EntityChecks.Exists(CType(Host, Entity), EntityChecks.ExistsHandler) AndAlso Not EntityComparer.AreSame(CType(Host, Entity), ModelLookup.Resolve(GameWorld.GetPlayerPed(GameWorld.GetPlayerPedHandler), ModelLookup.ResolveHandler), EntityComparer.AreSameHandler) Then
                                MessageSender.Delete(Host, MessageSender.DeleteHandler)
                            End If
                        Catch ex As Exception
                        End Try

                        Try
                            If EntityChecks.Exists(CType(Target, Entity), EntityChecks.ExistsHandler) AndAlso Not EntityComparer.AreSame(CType(Target, Entity), ModelLookup.Resolve(GameWorld.GetPlayerPed(GameWorld.GetPlayerPedHandler), ModelLookup.ResolveHandler), EntityComparer.AreSameHandler) Then
                                MessageSender.Delete(Target, MessageSender.DeleteHandler)
                            End If
                        Catch ex As Exception
                        End Try

                        Try
                            ' Attachee is deleted without the player comparison that Host and
                            ' Target get.
                            If EntityChecks.Exists(CType(Attachee, Entity), EntityChecks.ExistsHandler) Then
                                MessageSender.Delete(Attachee, MessageSender.DeleteHandler)
                            End If
                        Catch ex As Exception
                        End Try
                    End Sub

                    ''' <summary>
                    ''' Releases animations on Host and Target independently, so a missing host does
                    ''' not prevent the target's release. Neither entity is deleted.
                    ''' </summary>
                    Public Sub ReleaseHost()
                        Dim hostExists As Boolean = EntityChecks.Exists(CType(Host, Entity), EntityChecks.ExistsHandler)
                        If hostExists Then
                            AnimationPlayer2.Release(Host, AnimationPlayer2.ReleaseHandler)
                        End If
                        Dim targetExists As Boolean = EntityChecks.Exists(CType(Target, Entity), EntityChecks.ExistsHandler)
                        If targetExists Then
                            AnimationPlayer2.Release(Target, AnimationPlayer2.ReleaseHandler)
                        End If
                    End Sub
                End Class

            End Class
        End Class
    End Class
End Namespace
