Imports System.Reflection
Imports System.Windows.Forms
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports Xunit

''' <summary>
''' The railgun (ManagePedGuards, run by OnTick before the registration check, PBS.9.vb:169): the
''' hand glow while the player holds it, a shot's hit at its impact, and hostile railgunners.
''' </summary>
<Collection("World")>
Public Class RailgunTests

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance

    <Fact>
    Public Sub HoldingTheRailgunGlowsAndAShotHitsThePedAhead()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim player As Ped = GTA.Game.Player.Character
            Dim victim As Ped = ModWorld.Spawn(New Vector3(0.35F, 6, 0))
            player.Weapons.Give(WeaponHash.Railgun, 10, True, True)
            ' The glow restarts every 900 ms of the wall clock (Now), which frames here outrun.
            Threading.Thread.Sleep(1000)
            StandIn.RunFrames(2)
            Assert.Equal(2, ModWorld.Count("on ped #" & player.Handle & " bone 6286"))
            Assert.True(ModWorld.Count("light ") >= 2 AndAlso ModWorld.Count("rgba(0,255,0,255)") = ModWorld.Count("light "), "the lime lights")

            ModWorld.Press(GTA.Control.Attack)
            Assert.True(StandIn.GetState(victim.Handle).IsRagdoll, "the hit ped knocked down")
            Assert.True(victim.Health < 100)
            Assert.Equal(1, ModWorld.Count("#50434 on prop"))
            Assert.Null(StandIn.LastException)
        End Using
    End Sub

    <Fact>
    Public Sub AtAHighWantedLevelArmedFoesBecomeRailgunners()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
            Dim player As Ped = GTA.Game.Player.Character
            ' The option and its limits have no ini key in any file: given as a loader would have.
            SetField(w, "IsDebugMode", True)
            SetField(w, "PedLimit", 2)
            SetField(w, "DistanceThreshold", 300.0)
            Dim foe As Ped = ModWorld.Spawn(New Vector3(3, 10, 0))
            foe.Weapons.Give(WeaponHash.Pistol, 50, True, True)
            foe.Task.FightAgainst(player)
            GTA.Game.Player.WantedLevel = 3

            ' The check in force: the refusal (closed with Enter), then the overlay.
            Assert.True(ModWorld.RunUntil(60, Function() ModWorld.Count("""#85934") > 0), "the refusal")
            StandIn.PressKey(Keys.Return)
            Assert.True(ModWorld.RunUntil(60, Function() ModWorld.Count("""#81482""") > 0), "the overlay")
            For frame As Integer = 1 To 120
                StandIn.RunFrame()
                ' OnTick's last step past the check (PBS.9.vb:349): the scan runs when it is a multiple of 500.
                Dim counter As Integer = CShort(w.Field("ScanCounter")) + CShort(w.Field("PollIntervalMs"))
                SetField(w, "ScanCounter", CShort(If(counter > 1000, 0, counter)))
            Next

            Assert.Equal(1, StandIn.Lines.FindAll(Function(l) l.StartsWith("blip create") AndAlso l.EndsWith("on ped #" & foe.Handle)).Count)
            Assert.Equal(1, ModWorld.Count("sprite 150"))
            Assert.Equal(300, foe.Health)
            Assert.Equal(WeaponHash.Railgun, foe.Weapons.Current.Hash)
            Assert.False(foe.Weapons.HasWeapon(WeaponHash.Pistol))
            Assert.Null(StandIn.LastException)
        End Using
    End Sub

    Private Shared Sub SetField(w As ModWorld, name As String, value As Object)
        GetType(App.PedBehaviorScript).GetField(name, Flags).SetValue(w.Script, value)
    End Sub
End Class
