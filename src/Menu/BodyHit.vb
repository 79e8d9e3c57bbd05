' Builds a three-ped effect from one victim ped and drives it over time. The constructor spawns
' two peds from the victim's model and records a start time. RunStateMachine is called repeatedly:
' it animates the spawned peds and, while _isAttached is set and more than 50 has elapsed since
' the constructor, keeps calling Holder30.Run on this instance. ApplyBodyReactions clears
' _isAttached, which stops that timed branch. It then attaches a spawned ped to the victim's head
' bone, ragdolls the victim, starts tracked particle effects and sets 10000 ms timers on the
' spawned peds.
Imports GTA
Imports GTA.Native
Imports GTA.Math

Namespace Menu
Partial Public Class ScriptHost

    Partial Public Class Incidents

        Partial Public Class PedEffects

            Partial Public Class BodyHit
                ''' <summary>
                ''' Holds the owning PedEffects as Object; its only use here is as the first
                ''' argument to HostLinks.Link in ApplyBodyReactions.
                ''' </summary>
                Private _hostEntity As Object
                Public Anchor As Object
                Public Host As Object
                Public Attachee As Object

                ''' <summary>
                ''' Set True by the constructor and cleared on the first line of ApplyBodyReactions;
                ''' while False, RunStateMachine's timed check always yields False.
                ''' </summary>
                Private _isAttached As Boolean
                ''' <summary>
                ''' Start time stamped by the constructor and subtracted from the current time in
                ''' RunStateMachine.
                ''' </summary>
                Private _attachTime As DateTime

                ''' <summary>
                ''' Set True only at the end of ApplyBodyReactions and not read in this class.
                ''' </summary>
                Public IsFrozen As Boolean
                ''' <summary>
                ''' Starts as Nothing. Both methods use it only when Attachee fails
                ''' EntityChecks.Exists, so Attachee always takes precedence.
                ''' </summary>
                Public Target As Object
                ''' <summary>
                ''' When True, every RunStateMachine call ends by throwing an exception.
                ''' </summary>
                Public KeepUpright As Boolean
                ''' <summary>
                ''' A zero vector means the head attachment keeps its fixed offset; any other value
                ''' is applied on top of it, together with AttachRotation.
                ''' </summary>
                Public AttachOffset As Vector3
                Public AttachRotation As Vector3

                ''' <summary>
                ''' A head cut of the ped p: p (Anchor) loses its head; a copy of it made in its
                ''' place keeps only the head (Host, held by RunStateMachine) and hangs on a carrier
                ''' (Attachee, made invisible there) that a finisher carries and throws. The cut
                ''' itself (ApplyBodyReactions) follows 50 ms later, timed from _attachTime. The
                ''' group's bone-draw call (TryStartReaction) is reached through _hostEntity.
                ''' </summary>
                Public Sub New(ByVal p As Ped, ByVal owner As PedEffects)
                    Diagnostics2.iad(Diagnostics2.hzj)
                    Diagnostics2.iad(Diagnostics2.hzk)
                    _hostEntity = owner
                    Anchor = p
                    ' Attachee is spawned before Host, at the victim's position and from the same
                    ' model.
                    Attachee = World.CreatePed(p.Model, p.Position)
                    Target = Nothing
                    _isAttached = True
                    ' The timing in RunStateMachine is measured from here, so construct the object
                    ' just before its first tick.
                    _attachTime = Clock.GetNow(Clock.GetNowCall)
                    Dim body As Ped = World.CreatePed(p.Model, p.Position)
                    ' CreatePed may fail. Host is still assigned whatever it returned, and
                    ' RunStateMachine then returns at its first check.
                    If body IsNot Nothing AndAlso body.Exists() Then
                        ' Copies the victim's appearance onto the new ped; matching the heading
                        ' makes the copy face the same way.
                        [Function].Call(Hash.CLONE_PED_TO_TARGET, p, body)
                        body.Heading = p.Heading
                    End If
                    Host = body
                End Sub

                Public Sub RunStateMachine()

                    ' Nothing below may touch Host unless Host exists, so the whole tick is
                    ' skipped without it.
                    If EntityChecks.Exists(CType(Host, Entity), EntityChecks.ExistsCall) = False Then
                        Return
                    End If

                    ' The same pair of calls goes to Attachee or, failing that, to Target.
                    ' AnimationControl.Apply runs only when ObjectChecks.GetState is True.
                    If EntityChecks.Exists(CType(Attachee, Entity), EntityChecks.ExistsCall) Then
                        If ObjectChecks.GetState(Attachee, ObjectChecks.GetStateCall) Then
                            AnimationControl.Apply(Attachee, False, AnimationControl.ApplyFirst)
                        End If
                        HotkeyBinder.Apply(Attachee, 0, HotkeyBinder.ApplySecond)
                    ElseIf EntityChecks.Exists(CType(Target, Entity), EntityChecks.ExistsCall) Then
                        If ObjectChecks.GetState(Target, ObjectChecks.GetStateCall) Then
                            AnimationControl.Apply(Target, False, AnimationControl.ApplyFirst)
                        End If
                        HotkeyBinder.Apply(Target, 0, HotkeyBinder.ApplySecond)
                    End If

                    If Not ObjectChecks.GetState(Host, ObjectChecks.GetStateCall) Then
                        AnimationControl.Apply(Host, True, AnimationControl.ApplyFirst)
                    End If

                    PedTasks2.Run(CType(Host, Ped), PedTasks2.RunFirst)

                    ' There are three cases for the clip named by keys 16068 and 53524. If Host is
                    ' already playing it, two EntityAnimator calls with 0.5 and 0.0 are applied.
                    ' If it is not playing and ActionCheck fails, two native calls run, then
                    ' HotkeyBinder with 1000, then a bone-based play. Otherwise the clip is
                    ' started with holdLastFrame, so it stays on its final pose.
                    If EntityCheck.IsPlaying(CType(Host, Entity), HashLookup.GetText(16068, HashLookup.Table), HashLookup.GetText(53524, HashLookup.Table), 1.0, EntityCheck.IsPlayingCall) Then
                        EntityAnimator.Apply(CType(Host, Entity), HashLookup.GetText(16068, HashLookup.Table), HashLookup.GetText(53524, HashLookup.Table), 0.5, EntityAnimator.ApplyFirst)
                        EntityAnimator.Apply(CType(Host, Entity), HashLookup.GetText(16068, HashLookup.Table), HashLookup.GetText(53524, HashLookup.Table), 0.0, EntityAnimator.ApplySecond)

                        If ActionCheck.Check(Host, ActionCheck.CheckCall) Then
                            AnimationPlayer2.Play(Host, AnimationPlayer2.PlayFirst)
                        End If
                    ElseIf Not ActionCheck.Check(Host, ActionCheck.CheckCall) Then
                        NativeInvoker.Invoke(CType(8195582117541601333UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(Host, Ped), NativeArgs.FromPedCall)}, NativeInvoker.InvokeCall)
                        NativeInvoker.Invoke(CType(10199190270953494990UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(Host, Ped), NativeArgs.FromPedCall)}, NativeInvoker.InvokeCall)
                        HotkeyBinder.Apply(Host, 1000, HotkeyBinder.ApplyFirst)
                        AnimationPlayer2.Play(BoneLookup.Find(Host, BoneLookup.FindCall), AnimationPlayer2.PlaySecond)
                    Else
                        PedAnimator.Play(CType(Host, Ped), HashLookup.GetText(16068, HashLookup.Table), HashLookup.GetText(53524, HashLookup.Table), 20.0, Global.Game.Animation.animFlags.holdLastFrame, False, 1.0, 0.5, True, "", -8.0, -1, False, PedAnimator.PlayCall)
                    End If

                    Holder40.Run(Me, Holder40.Holder40Slot03)

                    ' Runs on every tick after the branch above, for Host and, if it exists, for
                    ' Target.
                    NativeInvoker.Invoke(CType(13312289524232936207UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(Host, Ped), NativeArgs.FromPedCall)}, NativeInvoker.InvokeCall)
                    AnimationControl.Apply(Host, True, AnimationControl.ApplySecond)

                    If EntityChecks.Exists(CType(Target, Entity), EntityChecks.ExistsCall) Then
                        NativeInvoker.Invoke(CType(13312289524232936207UL, Hash), New InputArgument() {NativeArgs.FromPed(CType(Target, Ped), NativeArgs.FromPedCall)}, NativeInvoker.InvokeCall)
                        AnimationControl.Apply(Target, True, AnimationControl.ApplySecond)
                    End If

                    ' Example: a tick whose Total comes to 40 gives False, and one at 60 gives
                    ' True. Exactly 50 is still False because the comparison is strict.
                    Dim isOverdue As Boolean
                    If _isAttached Then
                        Dim currentTime As DateTime = Clock.GetNow(Clock.GetNowCall)
                        Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, _attachTime, TimeMath.SubtractCall)
                        isOverdue = TimeSpanMath.Total(elapsed, TimeSpanMath.TotalCall) > 50.0
                    Else
                        isOverdue = False
                    End If

                    ' Holder30.Run fires on every overdue tick, not once. It stops only after
                    ' ApplyBodyReactions clears _isAttached.
                    If isOverdue Then
                        Holder30.Run(Me, False, Holder30.Holder30Slot15)
                    End If

                    ' The exception is raised after both sends, so the caller of RunStateMachine
                    ' must be ready to catch it whenever KeepUpright is set.
                    If KeepUpright Then
                        MessageSender.Send(Host, MessageSender.SendCall)
                        If EntityChecks.Exists(CType(Attachee, Entity), EntityChecks.ExistsCall) Then
                            MessageSender.Send(Attachee, MessageSender.SendCall)
                        End If
                        Throw New Exception(HashLookup.GetText(26404, HashLookup.Table))
                    End If

                End Sub

                Public Sub ApplyBodyReactions(Optional skipAnchor As Boolean = False)

                    ' Cleared first, so RunStateMachine's timed branch stops even if a later step
                    ' here fails.
                    _isAttached = False

                    ' With skipAnchor True, the victim gets no task run, no Holder30 call and no
                    ' link. The ragdoll and the effect on it further down still happen.
                    If Not skipAnchor Then
                        PedTasks2.Run(CType(Anchor, Ped), PedTasks2.RunSecond)
                        Holder30.Run(Anchor, True, Holder30.Holder30Slot14)
                        HostLinks.Link(_hostEntity, EntityKeys.GetKey(Anchor, EntityKeys.GetKeyCall), 31086, 56604, HostLinks.LinkCall)
                    End If

                    ' Host always gets the same task and Holder30 calls; its link uses 0 and 39317
                    ' instead of the victim's 31086 and 56604.
                    PedTasks2.Run(CType(Host, Ped), PedTasks2.RunSecond)
                    Holder30.Run(Host, True, Holder30.Holder30Slot14)
                    HostLinks.Link(_hostEntity, EntityKeys.GetKey(Host, EntityKeys.GetKeyCall), 0, 39317, HostLinks.LinkCall)

                    ' The spawned ped is attached to the victim's SKEL_Head bone at a fixed offset
                    ' and rotation, with EntityCleanup.Clean called on it before and after
                    ' attaching.
                    If EntityChecks.Exists(CType(Attachee, Entity), EntityChecks.ExistsCall) Then
                        EntityCleanup.Clean(Attachee, EntityCleanup.CleanCall)
                        EntityAttacher.Attach(Attachee, CType(Anchor, Entity), BoneIndexer.IndexOf(Anchor, Bone.SKEL_Head, BoneIndexer.IndexOfCall), New Vector3(0.038F, 0.008F, 0.085F), New Vector3(180.0F, -90.0F, 140.0F), EntityAttacher.AttachCall)
                        EntityCleanup.Clean(Attachee, EntityCleanup.CleanCall)

                        ' Comparing against New Vector3() skips the extra placement when
                        ' AttachOffset was never set.
                        If VectorCompare.Differs(AttachOffset, New Vector3(), VectorCompare.DiffersCall) Then
                            Drawer.Place(Attachee, AttachOffset, AttachRotation, Drawer.PlaceCall)
                            EntityActions.SetOffset(Attachee, AttachOffset, EntityActions.SetOffsetCall)
                        End If
                    ElseIf EntityChecks.Exists(CType(Target, Entity), EntityChecks.ExistsCall) Then
                        EntityCleanup.Clean(Target, EntityCleanup.CleanCall)
                        EntityAttacher.Attach(Target, CType(Anchor, Entity), BoneIndexer.IndexOf(Anchor, Bone.SKEL_Head, BoneIndexer.IndexOfCall), New Vector3(0.038F, 0.008F, 0.085F), New Vector3(180.0F, -90.0F, 140.0F), EntityAttacher.AttachCall)
                        EntityCleanup.Clean(Target, EntityCleanup.CleanCall)
                        AnimationPlayer2.Play(Target, AnimationPlayer2.PlayFirst)
                    End If

                    ' Both -1 durations are passed as given to PedRagdoll.Start.
                    PedRagdoll.Start(CType(Anchor, Ped), -1, -1, Global.Game.Animation.TRagdollType.undefined, True, True, False, PedRagdoll.StartCall)

                    ' The effect is spawned on the victim at bone 24818 and handed to
                    ' EffectTracker with 1000.
                    EffectTracker.Track(EffectSpawner.Spawn(CType(Anchor, Entity), 24818, HashLookup.GetText(98158, HashLookup.Table), HashLookup.GetText(12640, HashLookup.Table), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 90.0F, 0.0F), 1.0, 1.0, -1, Nothing, -1.0, -1.0, True, EffectSpawner.SpawnCall), CType(Anchor, Entity), 1000, -1.0, -1.0, True, EffectTracker.TrackCall)

                    ' The effect on Attachee reuses the head-attachment offset and rotation. In
                    ' the Target case the effect goes on Host at scale 0.5, while the 10000 ms
                    ' timer goes on Target.
                    If EntityChecks.Exists(CType(Attachee, Entity), EntityChecks.ExistsCall) Then
                        EffectTracker.Track(EntityEffects.Start(CType(Attachee, Entity), HashLookup.GetText(98158, HashLookup.Table), HashLookup.GetText(12640, HashLookup.Table), New Vector3(0.038F, 0.008F, 0.085F), New Vector3(180.0F, -90.0F, 140.0F), 1.0, 1.0, False, -1, Nothing, -1.0, -1.0, True, EntityEffects.StartCall), CType(Attachee, Entity), 1000, -1.0, -1.0, True, EffectTracker.TrackCall)
                        EntityTimers.Schedule(CType(Attachee, Entity), 10000, True, EntityTimers.ScheduleCall)
                    ElseIf EntityChecks.Exists(CType(Target, Entity), EntityChecks.ExistsCall) Then
                        EffectTracker.Track(EntityEffects.Start(CType(Host, Entity), HashLookup.GetText(98158, HashLookup.Table), HashLookup.GetText(12640, HashLookup.Table), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 0.0F, 0.0F), 0.5, 1.0, False, -1, Nothing, -1.0, -1.0, True, EntityEffects.StartCall), CType(Host, Entity), 1000, -1.0, -1.0, True, EffectTracker.TrackCall)
                        EntityTimers.Schedule(CType(Target, Entity), 10000, True, EntityTimers.ScheduleCall)
                    End If

                    ' Host gets its 10000 ms timer in every case, whichever of Attachee or Target
                    ' existed.
                    EntityTimers.Schedule(CType(Host, Entity), 10000, True, EntityTimers.ScheduleCall)

                    IsFrozen = True

                End Sub

            End Class

            ''' <summary>
            ''' Body-region codes 0 to 7; none of them is used by BodyHit.
            ''' </summary>
            Public Enum TBodyPart As Integer
                fullBody = 0
                upper = 1
                lower = 2
                legs = 3
                arms = 4
                head = 5
                torso = 6
                pelvis = 7
            End Enum

        End Class

        ''' <summary>
        ''' Load state with three values, starting from none = 0.
        ''' </summary>
        Public Enum TStatus As Integer
            none = 0
            notLoaded = 1
            loaded = 2
        End Enum

    End Class

    ''' <summary>
    ''' Menu outcomes. none is 2 here, not 0, so compare by name rather than by a default of zero.
    ''' </summary>
    Public Enum menuResult As Integer
        navigate = 0
        selectItem = 1
        none = 2
        valuesInc = 3
        valuesDec = 4
    End Enum

End Class
End Namespace
