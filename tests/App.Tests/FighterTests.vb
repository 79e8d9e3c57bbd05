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
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim player As Ped = GTA.Game.Player.Character
            Dim crowds = DirectCast(w.Field("ActiveModelHandle"), PedTracking.PedSystem.Crowds)
            Dim state As New App.PedBehaviorScript.AttackState(w.Entry("Ranger"), crowds, DirectCast(w.Field("DefaultProfile"), Global.Game.Animation.AttackProfile), player.Position + New Vector3(30, 0, 50))
            Dim ctx = DirectCast(state.Context, App.PedBehaviorScript.PedContext)
            Dim fighter = DirectCast(ctx.Target, Ped)
            ' No file gives PedSettings.FlightPhase (a spawned character's MaxHealth) an ini key, so the
            ' constructor set MaxHealth 0 and Health = MaxHealth killed the ped: given here as a loader
            ' would have, and the ped as that constructor would have left it.
            ctx.Config.FlightPhase = 1000
            fighter.MaxHealth = ctx.Config.FlightPhase
            [Function].Call(Hash.RESURRECT_PED, fighter)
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
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim player As Ped = GTA.Game.Player.Character
            Dim crowds = DirectCast(w.Field("ActiveModelHandle"), PedTracking.PedSystem.Crowds)
            Dim state As New App.PedBehaviorScript.AttackState(w.Entry("Ranger"), crowds, DirectCast(w.Field("DefaultProfile"), Global.Game.Animation.AttackProfile), player.Position + New Vector3(30, 0, 50))
            Dim ctx = DirectCast(state.Context, App.PedBehaviorScript.PedContext)
            Dim fighter = DirectCast(ctx.Target, Ped)
            ' As in the test above (FlightPhase); and no file gives PedSettings.HitCount (how far the AI may be
            ' from its victim) an ini key: at 0 every tick takes the far branch, which moves the absent _prop.
            ctx.Config.FlightPhase = 1000
            ctx.Config.HitCount = 200
            fighter.MaxHealth = ctx.Config.FlightPhase
            [Function].Call(Hash.RESURRECT_PED, fighter)
            state.LastEntity = player
            ctx.IsTracking = True
            DirectCast(w.Field("PendingItems"), List(Of App.PedBehaviorScript.PedContext)).Add(ctx)
            state.ComboCount = 1
            ctx.CrowdMember = GroupAssigner.Assign(crowds, fighter, GroupAssigner.AsFollower)
            Dim other As Ped = ModWorld.Spawn(New Vector3(4, 0, 0))
            other.Task.FightAgainst(player) ' a ped attacking the player, near it: the ally crowd's pick

            Dim aim = GetType(App.PedBehaviorScript.AttackState).GetField("Aim", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Assert.True(ModWorld.RunUntil(295, Function() CByte(aim.GetValue(state)) = 2), "the fighter starts its attack")
            Assert.Equal(other.Handle, DirectCast(ctx.CachedEntity, Entity).Handle)
            Assert.True(fighter.Position.DistanceTo(other.Position) < 3, "at its victim")
            Assert.Equal(App.PedBehaviorScript.TSpecialAttack.none, CType(ctx.SpecialAttack, App.PedBehaviorScript.TSpecialAttack))
            Assert.Null(StandIn.LastException)
        End Using
    End Sub
End Class
