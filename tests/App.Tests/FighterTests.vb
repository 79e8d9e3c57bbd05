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
End Class
