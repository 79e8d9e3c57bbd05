Imports System.Collections.Generic
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports Xunit

''' <summary>
''' Spawning a preset as an AI fighter, beginning behind the registration check: the test does what
''' BuildEntry (PBS.4.vb) does once the check has let it on, in its last branch (an attacker near the
''' player): the AttackState with the script's crowds and default profile, the player as its Source,
''' the context kept in SpawnedEntities and joined to the crowds' enemy side. Then frames run as the
''' host runs them; OnTick ticks the tracker (AttackState.RunBehaviorTick).
''' </summary>
<Collection("World")>
Public Class FighterTests

    <Fact>
    Public Sub ThePresetSpawnsAsAFighterThatGoesForThePlayer()
        Using w As New ModWorld()
            Dim state As App.PedBehaviorScript.AttackState = NewFighter(w)
            Dim player As Ped = GTA.Game.Player.Character
            Dim crowds = DirectCast(w.Field("ActiveModelHandle"), PedTracking.PedSystem.Crowds)
            Dim ctx = DirectCast(state.Context, App.PedBehaviorScript.PedContext)
            Dim fighter = DirectCast(ctx.Target, Ped)
            state.Source = player
            NativeCover.Apply(ctx, player, NativeCover.Attach)
            ctx.IsArmed2 = True
            DirectCast(w.Field("SpawnedEntities"), List(Of App.PedBehaviorScript.PedContext)).Add(ctx)
            state.ComboCount = 1
            ctx.CrowdMember = GroupAssigner.Assign(crowds, fighter, GroupAssigner.AsAttacker)

            Assert.True(state.IsActive)
            Assert.Equal(New Model("s_m_y_ranger_01").Hash, fighter.Model.Hash)
            Assert.True(ModWorld.Count("create ped #" & fighter.Handle & " model s_m_y_ranger_01") = 1, "the fighter appears")
            ' Within the character's own check's first 5 s it flies from 50 up and 30 away to the player.
            Dim start As Single = fighter.Position.DistanceTo(player.Position)
            Assert.True(ModWorld.RunUntil(280, Function() fighter.Position.DistanceTo(player.Position) < 3), "the fighter reaches the player")
            Assert.True(start > 50)
            Assert.Equal(player.Handle, DirectCast(DirectCast(ctx.CrowdMember, PedTracking.PedSystem.Crowds.CrowdController).Candidate, Entity).Handle)
            Assert.True(ModWorld.Count("blip #") > 0, "its blip")
            Assert.False(fighter.IsDead)
            Assert.Null(StandIn.LastException)
        End Using
    End Sub

    ''' <summary>
    ''' BuildEntry's first branch (a follower: LastEntity the player, PendingItems, the crowds' ally side), with a
    ''' ped near the player: the fighter takes that ped as its victim, flies to it and starts its attack (Aim 2)
    ''' within the character's own check window. It does not strike: its attack chooser finds no attack, since
    ''' every special attack (ai_melee included) must be offered by the profile and DefaultProfile holds none.
    ''' </summary>
    <Fact>
    Public Sub AFollowerFighterTakesAPedNearThePlayerAsItsVictimAndStartsItsAttack()
        Using w As New ModWorld()
            Dim state As App.PedBehaviorScript.AttackState = NewFighter(w)
            Dim ctx = DirectCast(state.Context, App.PedBehaviorScript.PedContext)
            Dim fighter = DirectCast(ctx.Target, Ped)
            Dim other As Ped = FollowNearAFoe(w, state)

            Assert.True(RunToAttack(state), "the fighter starts its attack")
            Assert.Equal(other.Handle, DirectCast(ctx.CachedEntity, Entity).Handle)
            Assert.True(fighter.Position.DistanceTo(other.Position) < 3, "at its victim")
            Assert.Equal(App.PedBehaviorScript.TSpecialAttack.none, CType(ctx.SpecialAttack, App.PedBehaviorScript.TSpecialAttack))
            Assert.Null(StandIn.LastException)
        End Using
    End Sub

    ''' <summary>
    ''' The preset switches two of the character's attack states on for the AI ([label] #96248=True: the
    ''' upper take-down 203 and the head rip-off 10), so the fighter's attack chooser finds attacks the
    ''' profile offers. On arrival the fighter's dash (UpdateProximity, UpdateAgent's phase 2) starts its
    ''' next melee state (Anchor2, the light punch) on the victim; the fighter's own tick (RunStateMachine)
    ''' steps it until the punch lands and on to its end (Level 0).
    ''' </summary>
    <Fact>
    Public Sub TheFightersAttackHitsItsVictim()
        Using w As New ModWorld()
            Dim state As App.PedBehaviorScript.AttackState = NewFighter(w, "[#51128]", "#96248=True", "[#51738]", "#96248=True")
            Dim ctx = DirectCast(state.Context, App.PedBehaviorScript.PedContext)
            Dim fighter = DirectCast(ctx.Target, Ped)
            Dim other As Ped = FollowNearAFoe(w, state)
            Dim anchor2 = GetType(App.PedBehaviorScript.PedContext).GetField("Anchor2", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim melee As Func(Of App.PedBehaviorScript.PedContext.StateBase) = Function() DirectCast(anchor2.GetValue(ctx), App.PedBehaviorScript.PedContext.StateBase)

            Assert.True(ctx.GetEntryFlag(203) AndAlso ctx.GetEntryFlag(10), "the preset's states are flagged")
            Assert.True(ModWorld.RunUntil(295, Function() melee() IsNot Nothing AndAlso melee().Level > 0), "the fighter starts its melee on arrival")
            Assert.Contains(CType(ctx.SpecialAttack, App.PedBehaviorScript.TSpecialAttack), {App.PedBehaviorScript.TSpecialAttack.melee_upperTakeDown, App.PedBehaviorScript.TSpecialAttack.headRipOff})
            Assert.Equal(other.Handle, DirectCast(ctx.CachedEntity, Entity).Handle)
            Dim health As Integer = StandIn.GetState(other.Handle).Health
            Assert.True(ModWorld.RunUntil(60, Function() StandIn.GetState(other.Handle).Health < health), "the victim's health drops")
            Assert.True(StandIn.GetState(other.Handle).IsRagdoll)
            Assert.True(ModWorld.RunUntil(60, Function() melee().Level = 0), "the punch ends itself")
            Assert.True(ModWorld.Count("ragdoll ped #" & other.Handle) > 0 AndAlso ModWorld.Count("on ped #" & other.Handle & " bone") > 0, "ragdoll and the hit's particles")
            ' The dash started the punch (IsFleeing, UpdateAgent), so it lands through ApplyPunchHit: the hit's effect on the fighter.
            Assert.Equal(1, ModWorld.Count("particle looped #20754 #52928 on ped #" & fighter.Handle))
            Assert.Null(StandIn.LastException)
        End Using
    End Sub

    ''' <summary>
    ''' A victim farther than HitCount (200) from the fighter: the tracker's far branch starts the context's
    ''' jump to a point 25 around it (Prop, the context's PedWatcher) and ends each tick while the jump is
    ''' under way; the jump's first stage runs on to its second (the glow on seven bones), with no notice.
    ''' </summary>
    <Fact>
    Public Sub AFighterWhoseVictimIsFarAwayJumpsTowardIt()
        Using w As New ModWorld()
            Dim state As App.PedBehaviorScript.AttackState = NewFighter(w)
            Dim ctx = DirectCast(state.Context, App.PedBehaviorScript.PedContext)
            Dim fighter = DirectCast(ctx.Target, Ped)
            Dim other As Ped = FollowNearAFoe(w, state)
            Assert.True(RunToAttack(state), "the fighter reaches its victim")

            other.Position = GTA.Game.Player.Character.Position + New Vector3(250, 0, 0)
            StandIn.RunFrames(60)
            Assert.True(DirectCast(ctx.Prop, App.PedBehaviorScript.PedContext.PedWatcher).IsActive(), "the jump is under way")
            Assert.Equal(7, ModWorld.Count("particle looped #12796 #20560 on ped #" & fighter.Handle))
            Assert.Equal(0, ModWorld.Count("#21038"))
            Assert.Null(StandIn.LastException)
        End Using
    End Sub

    ''' <summary>
    ''' The fighter's death: its tracker's tick (RunBehaviorTick, state 278) calls AttackState.remove, which removes
    ''' its blip, hands the ped back to the game after 10 s (EntityFader = Game.Animation.DeleteAfter, not deleting) and
    ''' releases its context; the tick then throws the hidden message OnTick drops the tracker on, silently.
    ''' </summary>
    <Fact>
    Public Sub TheFightersDeathRemovesItsBlipAndFadesItOut()
        Using w As New ModWorld()
            Dim state As App.PedBehaviorScript.AttackState = NewFighter(w)
            Dim player As Ped = GTA.Game.Player.Character
            Dim crowds = DirectCast(w.Field("ActiveModelHandle"), PedTracking.PedSystem.Crowds)
            Dim ctx = DirectCast(state.Context, App.PedBehaviorScript.PedContext)
            Dim fighter = DirectCast(ctx.Target, Ped)
            ' The stand-in does not make a created ped a mission entity as the game does, so the test does.
            fighter.IsPersistent = True
            state.Source = player
            DirectCast(w.Field("SpawnedEntities"), List(Of App.PedBehaviorScript.PedContext)).Add(ctx)
            ctx.CrowdMember = GroupAssigner.Assign(crowds, fighter, GroupAssigner.AsAttacker)
            Dim trackers = DirectCast(w.Field("PropTrackers"), List(Of App.PedBehaviorScript.AttackState))
            StandIn.RunFrames(30)
            Assert.Contains(state, trackers)
            Dim blip As Integer = DirectCast(state.Anchor, Blip).Handle

            fighter.Kill()
            Dim died As Integer = StandIn.GameTime
            Assert.True(ModWorld.RunUntil(10, Function() Not trackers.Contains(state)), "the tracker is dropped")
            Assert.Equal(1, ModWorld.Count("blip remove #" & blip))
            Assert.True(fighter.IsPersistent, "still kept")
            Assert.True(ModWorld.RunUntil(800, Function() Not fighter.IsPersistent), "handed back to the game")
            Assert.InRange(StandIn.GameTime - died, 10000, 10200)
            Assert.True(fighter.Exists())
            Assert.Null(StandIn.LastException)
        End Using
    End Sub

    ''' <summary>The preset (with the given lines) as a fighter 50 up and 30 away from the player, as BuildEntry builds it.</summary>
    Private Shared Function NewFighter(w As ModWorld, ParamArray lines As String()) As App.PedBehaviorScript.AttackState
        w.WritePreset("s_m_y_ranger_01", lines)
        w.StartMod()
        StandIn.RunFrames(5)
        Dim crowds = DirectCast(w.Field("ActiveModelHandle"), PedTracking.PedSystem.Crowds)
        Return New App.PedBehaviorScript.AttackState(w.Entry("Ranger"), crowds, DirectCast(w.Field("DefaultProfile"), Global.Game.Animation.AttackProfile), GTA.Game.Player.Character.Position + New Vector3(30, 0, 50))
    End Function

    ''' <summary>Runs frames until the fighter starts its attack on its victim (Aim 2), at most 295.</summary>
    Private Shared Function RunToAttack(state As App.PedBehaviorScript.AttackState) As Boolean
        Dim aim = GetType(App.PedBehaviorScript.AttackState).GetField("Aim", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return ModWorld.RunUntil(295, Function() CByte(aim.GetValue(state)) = 2)
    End Function

    ''' <summary>
    ''' BuildEntry's first branch (a follower: LastEntity the player, PendingItems, the crowds' ally side), and a
    ''' ped attacking the player near it, the ally crowd's pick, which it returns.
    ''' </summary>
    Private Shared Function FollowNearAFoe(w As ModWorld, state As App.PedBehaviorScript.AttackState) As Ped
        Dim player As Ped = GTA.Game.Player.Character
        Dim ctx = DirectCast(state.Context, App.PedBehaviorScript.PedContext)
        state.LastEntity = player
        ctx.IsTracking = True
        DirectCast(w.Field("PendingItems"), List(Of App.PedBehaviorScript.PedContext)).Add(ctx)
        state.ComboCount = 1
        ctx.CrowdMember = GroupAssigner.Assign(DirectCast(w.Field("ActiveModelHandle"), PedTracking.PedSystem.Crowds), DirectCast(ctx.Target, Ped), GroupAssigner.AsFollower)
        Dim other As Ped = ModWorld.Spawn(New Vector3(4, 0, 0))
        other.Task.FightAgainst(player)
        Return other
    End Function
End Class
