' Moves a grabbed target entity along with an anchor ped on each call, and drives the anchor's own
' animation. TrackNewEntity keeps a set of keys for entities already seen. RunSequence first
' checks that Target exists, then takes one of three attachment paths depending on the cover,
' looping, armed, weapon and dead flags. Several paths go through the Carrier holder. The first
' call only creates the holder, and later calls attach through it once its held entity exists.
' ApplyAnimation and PlayPedAnimation start and stop the same AnimName3 clip from AnimDictionary
' on Anchor.
Namespace Grabbing
Partial Public Class GrabController


    ''' <summary>
    ''' Adds the entity's key only when it is not already in SeenHandles, so each key is stored at
    ''' most once. The key is computed twice with the same arguments, once for the test and once for
    ''' the add.
    ''' </summary>
    Public Sub TrackNewEntity(entity As GTA.Entity)
        If Not SeenHandles.Contains(EntityKeys.GetKey(entity, EntityKeys.KeyHandler)) Then
            SeenHandles.Add(EntityKeys.GetKey(entity, EntityKeys.KeyHandler))
        End If
    End Sub

    Public Sub ResetState()
    End Sub


    ''' <summary>
    ''' Runs one step of the grab and takes exactly one of three top-level branches. The first is
    ''' cover with a ped target, chained through Carrier. The second is an active state with an
    ''' existing _heldEntity. The third is the default, which attaches the target to an Anchor bone.
    ''' Nothing runs if Target fails the existence check.
    ''' </summary>
    Public Sub RunSequence()
        Dim bone As GTA.Bone
        Dim offset As GTA.Math.Vector3
        Dim baseShift As GTA.Math.Vector3
        Dim heightDelta As Double
        Dim attachPosition, attachRotation As GTA.Math.Vector3
        Dim boneIndex As Integer
        Dim currentTime As Date
        Dim elapsed As TimeSpan

        If Not EntityChecks.Check(CType(Target, GTA.Entity), EntityChecks.ExistsCheck) Then Exit Sub

        ' While looping, ScriptInvoker2 must succeed before ControllerSetup runs; if it fails, the
        ' whole step is skipped.
        If IsLooping Then
            If Not ScriptInvoker2.Invoke(Me, False, ScriptInvoker2.InvokeHandler) Then Exit Sub
            ControllerSetup.Setup(Me, ControllerSetup.SetupHandler)
        End If

        If HasCover AndAlso EntityChecks.Check(CType(Target, GTA.Entity), EntityChecks.PedCheck) Then
            ' Carrier is created lazily and attaches nothing on the call that creates it. On later
            ' calls, once its HeldEntity exists, that entity is fixed to Anchor's right forearm at
            ' CoverPoint/EscapePoint. The target is then fixed to it at zero offset, so the target
            ' ends up wherever the holder sits.
            If Carrier Is Nothing Then
                Carrier = New Game.Animation.EntityHolder(HashLookup.Get(48426, HashLookup.GetHandler), Game.Animation.EntityHolder.TEntType.Vehicles, New GTA.Math.Vector3(), New GTA.Math.Vector3(), False, 50, Nothing, GTA.VehicleSeat.Driver)
            ElseIf EntityChecks.Check(CType(CType(Carrier, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecks.ExistsCheck) Then
                EntityLinker.Attach(CType(CType(Carrier, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), CType(Anchor, GTA.Entity), 0, BoneResolver.GetIndex(Anchor, GTA.Bone.SKEL_R_Forearm, BoneResolver.GetIndexHandler), CoverPoint, EscapePoint, False, False, False, False, True, False, EntityLinker.AttachHandler)
                EntityLinker.Attach(CType(Target, GTA.Entity), CType(CType(Carrier, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), 0, 0, New GTA.Math.Vector3(), New GTA.Math.Vector3(), False, False, False, False, True, False, EntityLinker.AttachHandler)
            End If

        ElseIf (IsLooping OrElse Armed OrElse HasWeapon OrElse IsDead) AndAlso EntityChecks.Check(CType(_heldEntity, GTA.Entity), EntityChecks.ExistsCheck) Then
            If EntityChecks.Check(CType(Target, GTA.Entity), EntityChecks.StateCheck) Then
                ' Goes on to the physics branch when not interrupted, when ActionCheck fails, or
                ' when the cooldown query passes. Otherwise it falls to the animation and pain
                ' branch below.
                If Not Interrupted OrElse Not ActionCheck.Check(Target, ActionCheck.CheckHandler) OrElse PedQuery.Query(Me, PedQuery.CooldownElapsed) Then
                    If EntityChecks.Check(CType(Target, GTA.Entity), EntityChecks.FlagCheck) Then
                        bone = CurrentBone
                        ' HitBone overrides CurrentBone for a single pass. With CurrentBone=A and
                        ' HitBone=B, this pass uses B and resets HitBone to A, so the next pass
                        ' uses A again.
                        If HitBone <> CurrentBone Then
                            bone = HitBone
                            HitBone = CurrentBone
                        End If
                        PhysicsLinker.Attach(CType(Target, GTA.Entity), CType(_heldEntity, GTA.Entity), BoneLookup2.GetIndex(CType(Target, GTA.Ped), CInt(bone), BoneLookup2.GetIndexHandler), 0, VectorFactory.Create(VectorFactory.CreateHandler), VectorFactory.Create(VectorFactory.CreateHandler), VectorFactory.Create(VectorFactory.CreateHandler), IsFrozen, 0, False, False, False, 0, PhysicsLinker.AttachHandler)
                    Else
                        ' LastCheckTime is stamped on every pass that reaches this branch, whether
                        ' or not the replay below runs.
                        LastCheckTime = Clock.Now(Clock.NowHandler)
                        If ActionCheck.Check(Target, ActionCheck.CheckHandler) AndAlso Not PedQuery.Query(Me, PedQuery.WithinHitWindow) Then
                            currentTime = Clock.Now(Clock.NowHandler)
                            elapsed = TimeMath.Subtract(currentTime, StartTime2, TimeMath.SubtractHandler)
                            ' Throttles the replay: the animation restarts only when more than 500
                            ' has accumulated since StartTime2, as totalled by TimeSpanMath.Total.
                            ' A total of 600 replays it and resets StartTime2, while 400 skips it.
                            ' EntityCleanup.Release still runs either way.
                            If TimeSpanMath.Total(elapsed, TimeSpanMath.TotalHandler) > 500 Then
                                StartTime2 = Clock.Now(Clock.NowHandler)
                                AnimationPlayer2.Play(BoneLookup.Get(CType(Target, GTA.Ped), BoneLookup.GetHandler), AnimationPlayer2.PlayHandler)
                            End If
                            EntityCleanup.Release(Target, EntityCleanup.ReleaseHandler)
                        End If
                        ' The ragdoll is applied on every pass of this branch, after the optional
                        ' replay and release.
                        PedRagdoll.Apply(CType(Target, GTA.Ped), -1, -1, Game.Animation.TRagdollType.Default, True, True, False, PedRagdoll.ApplyHandler)
                    End If
                Else
                    If EntityChecks.Check(CType(Target, GTA.Entity), EntityChecks.FlagCheck) Then
                        ' The animation state is switched off and then straight back on before the
                        ' clip is played again.
                        AnimationControl.SetState(CType(Target, GTA.Ped), False, AnimationControl.SetStateHandler)
                        AnimationControl.SetState(CType(Target, GTA.Ped), True, AnimationControl.SetStateHandler)
                        AnimationPlayer2.Play(BoneLookup.Get(CType(Target, GTA.Ped), BoneLookup.GetHandler), AnimationPlayer2.PlayHandler)
                    Else
                        ' Attaches to Anchor's GrabBone, with PositionOffset combined with
                        ' CoverPoint and the fixed rotation (90, 0, 170) combined with
                        ' EscapePoint.
                        EntityLinker.Attach(CType(Target, GTA.Entity), CType(Anchor, GTA.Entity), 0, BoneResolver.GetIndex(Anchor, GrabBone, BoneResolver.GetIndexHandler), VectorOps.Combine(PositionOffset, CoverPoint, VectorOps.CombineHandler), VectorOps.Combine(New GTA.Math.Vector3(90, 0, 170), EscapePoint, VectorOps.CombineHandler), False, False, False, True, True, False, EntityLinker.AttachHandler)
                    End If
                    ' The long pain sound plays on every pass of this branch, in both sub-cases.
                    PainPlayer.Play(CType(Target, GTA.Ped), Game.Animation.TPainType.pain_long, PainPlayer.PlayHandler)
                End If
            Else
                ' offset keeps the VectorFactory default unless the target is a ped. For a ped it
                ' is replaced by the offset of the bone found through ClipName.
                offset = VectorFactory.Create(VectorFactory.CreateHandler)
                If EntityChecks.Check(CType(Target, GTA.Entity), EntityChecks.PedCheck) Then
                    offset = BoneOps.GetOffset(Target, BoneIndexer.Resolve(CType(Target, GTA.Entity), BoneNames.GetIndex(CType(Target, GTA.Entity), DirectCast(ClipName, String), BoneNames.GetIndexHandler), BoneIndexer.ResolveHandler), BoneOps.GetOffsetHandler)
                    If Carrier Is Nothing Then
                        Carrier = New Game.Animation.EntityHolder(HashLookup.Get(48426, HashLookup.GetHandler), Game.Animation.EntityHolder.TEntType.Vehicles, New GTA.Math.Vector3(), New GTA.Math.Vector3(), False, 50, Nothing, GTA.VehicleSeat.Driver)
                    ElseIf EntityChecks.Check(CType(CType(Carrier, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecks.ExistsCheck) Then
                        ' The holder sits on _heldEntity, lowered 0.2 on Z from the bone offset
                        ' before CoverPoint is combined in, and is tilted by (45, 0, 0) combined
                        ' with EscapePoint.
                        EntityLinker.Attach(CType(CType(Carrier, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), CType(_heldEntity, GTA.Entity), 0, 0, VectorOps.Combine(VectorOps.Combine(offset, New GTA.Math.Vector3(0, 0, -0.2F), VectorOps.CombineHandler), CoverPoint, VectorOps.CombineHandler), VectorOps.Combine(New GTA.Math.Vector3(45, 0, 0), EscapePoint, VectorOps.CombineHandler), False, False, False, False, True, False, EntityLinker.AttachHandler)
                        EntityLinker.Attach(CType(Target, GTA.Entity), CType(CType(Carrier, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), 0, 0, New GTA.Math.Vector3(), New GTA.Math.Vector3(), False, False, False, False, True, False, EntityLinker.AttachHandler)
                    End If
                ElseIf IsDead Then
                    EntityLinker.Attach(CType(Target, GTA.Entity), CType(_heldEntity, GTA.Entity), 0, 0, VectorOps.Combine(BasePosition, CoverPoint, VectorOps.CombineHandler), VectorOps.Combine(BaseRotation, EscapePoint, VectorOps.CombineHandler), False, False, False, False, True, False, EntityLinker.AttachHandler)
                Else
                    PhysicsLinker.Attach(CType(Target, GTA.Entity), CType(_heldEntity, GTA.Entity), 0, 0, VectorOps.Combine(offset, CoverPoint, VectorOps.CombineHandler), EscapePoint, VectorFactory.Create(VectorFactory.CreateHandler), False, 0, False, False, False, 0, PhysicsLinker.AttachHandler)
                End If
            End If

        Else
            ' Only the X component of baseShift is used, and it is halved: 0.5 * 0.5 = 0.25 along
            ' X, combined with BaseOffset.
            baseShift = New GTA.Math.Vector3(0.5F, 0, 0)
            If EntityChecks.Check(CType(Target, GTA.Entity), EntityChecks.StateCheck) Then
                EntityLinker.Attach(CType(Target, GTA.Entity), CType(Anchor, GTA.Entity), 0, BoneLookup2.GetIndex(CType(Anchor, GTA.Ped), 24818, BoneLookup2.GetIndexHandler), VectorOps.Combine(New GTA.Math.Vector3(CSng(baseShift.X * 0.5), 0, 0), BaseOffset, VectorOps.CombineHandler), New GTA.Math.Vector3(0, 90, 0), False, False, False, False, True, False, EntityLinker.AttachHandler)
            Else
                EntityActions.Apply(Target, VectorFactory.Create(VectorFactory.CreateHandler), EntityActions.ApplyHandler)
                heightDelta = 0
                If EntityChecks.Check(CType(Target, GTA.Entity), EntityChecks.PedCheck) Then
                    ' heightDelta is the Z of bone 0's world position minus the Z of the looked-up
                    ' ped bone, passed through MathUtil3.Evaluate. For Z values of 1.0 and 0.4,
                    ' the input is 0.6. Non-peds keep 0, so their X offset starts at 0.95.
                    heightDelta = MathUtil3.Evaluate(GTA.Native.Function.Call(Of GTA.Math.Vector3)(GTA.Native.Hash.GET_WORLD_POSITION_OF_ENTITY_BONE, ArgConverter.FromEntity(CType(Target, GTA.Entity), ArgConverter.FromEntityHandler), ArgValues.FromInt(0, ArgValues.FromIntHandler)).Z - GTA.Native.Function.Call(Of GTA.Math.Vector3)(GTA.Native.Hash.GET_WORLD_POSITION_OF_ENTITY_BONE, ArgConverter.FromEntity(CType(Target, GTA.Entity), ArgConverter.FromEntityHandler), ArgValues.FromInt(GTA.Native.Function.Call(Of Integer)(GTA.Native.Hash.GET_PED_BONE_INDEX, ArgConverter.FromEntity(CType(Target, GTA.Entity), ArgConverter.FromEntityHandler), ArgConverter2.FromValue(HashLookup.Get(45890, HashLookup.GetHandler), ArgConverter2.FromValueHandler)), ArgValues.FromIntHandler)).Z, MathUtil3.EvaluateHandler)
                End If
                boneIndex = BoneLookup2.GetIndex(CType(Anchor, GTA.Ped), 24818, BoneLookup2.GetIndexHandler)
                ' Suppressed leaves BaseOffset out of the position. The rotation is the same (0,
                ' 90, 0) combined with EscapePoint in both cases.
                If Suppressed Then
                    attachPosition = VectorOps.Combine(VectorOps.Combine(New GTA.Math.Vector3(CSng(0.95 + heightDelta), 0, 0), EndOffset, VectorOps.CombineHandler), CoverPoint, VectorOps.CombineHandler)
                    attachRotation = VectorOps.Combine(New GTA.Math.Vector3(0, 90, 0), EscapePoint, VectorOps.CombineHandler)
                Else
                    attachPosition = VectorOps.Combine(VectorOps.Combine(VectorOps.Combine(New GTA.Math.Vector3(CSng(0.95 + heightDelta), 0, 0), BaseOffset, VectorOps.CombineHandler), EndOffset, VectorOps.CombineHandler), CoverPoint, VectorOps.CombineHandler)
                    attachRotation = VectorOps.Combine(New GTA.Math.Vector3(0, 90, 0), EscapePoint, VectorOps.CombineHandler)
                End If
                ' Ped targets use the same lazy Carrier chain, here on the Anchor bone found
                ' above. Non-peds are attached straight to that bone with the same position and
                ' rotation.
                If EntityChecks.Check(CType(Target, GTA.Entity), EntityChecks.PedCheck) Then
                    If Carrier Is Nothing Then
                        Carrier = New Game.Animation.EntityHolder(HashLookup.Get(48426, HashLookup.GetHandler), Game.Animation.EntityHolder.TEntType.Vehicles, New GTA.Math.Vector3(), New GTA.Math.Vector3(), False, 50, Nothing, GTA.VehicleSeat.Driver)
                    ElseIf EntityChecks.Check(CType(CType(Carrier, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), EntityChecks.ExistsCheck) Then
                        EntityLinker.Attach(CType(CType(Carrier, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), CType(Anchor, GTA.Entity), 0, boneIndex, attachPosition, attachRotation, False, False, False, False, True, False, EntityLinker.AttachHandler)
                        EntityLinker.Attach(CType(Target, GTA.Entity), CType(CType(Carrier, Game.Animation.EntityHolder).HeldEntity, GTA.Entity), 0, 0, New GTA.Math.Vector3(), New GTA.Math.Vector3(), False, False, False, False, True, False, EntityLinker.AttachHandler)
                    End If
                Else
                    EntityLinker.Attach(CType(Target, GTA.Entity), CType(Anchor, GTA.Entity), 0, boneIndex, attachPosition, attachRotation, False, False, False, False, True, False, EntityLinker.AttachHandler)
                End If
            End If
        End If
    End Sub


    Public Function IsReady() As Boolean
        ' True when either check passes; OrElse skips the Handle check when the Actor check
        ' already passed.
        Return ActionRunner.Check(Actor, ActionRunner.ActorCheck) OrElse ActionRunner.Check(Handle, ActionRunner.HandleCheck)
    End Function


    Friend Sub ApplyAnimation()
        ' Starts the clip only when it is not already playing, so repeated calls do not restart
        ' it. The call uses blend-in 8, blend-out -8 and duration -1.
        If Not EntityCheck.IsPlaying(CType(Anchor, GTA.Entity), DirectCast(AnimName3, String), DirectCast(AnimDictionary, String), 1, EntityCheck.IsPlayingHandler) Then
            PedAnimator.Play(CType(Anchor, GTA.Ped), DirectCast(AnimName3, String), DirectCast(AnimDictionary, String), 8, Game.Animation.animFlags.normal, False, 1, 0, True, "", -8, -1, False, PedAnimator.PlayHandler)
            ' The playback speed is changed only when BlendRatio differs from 1, leaving the
            ' default speed otherwise.
            If BlendRatio <> 1 Then
                EntityAnimator.SetSpeed(CType(Anchor, GTA.Entity), DirectCast(AnimName3, String), DirectCast(AnimDictionary, String), BlendRatio, EntityAnimator.SetSpeedHandler)
            End If
        End If
    End Sub

    Friend Sub PlayPedAnimation()
        ' Stops the same AnimName3 clip on Anchor that ApplyAnimation starts, passing 1.5 to the
        ' stop call.
        AnimationPlayer.Stop(CType(Anchor, GTA.Ped), DirectCast(AnimName3, String), DirectCast(AnimDictionary, String), 1.5, AnimationPlayer.StopHandler)
    End Sub

End Class
End Namespace
