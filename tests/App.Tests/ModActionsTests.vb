Imports System.Windows.Forms
Imports GTA
Imports GTA.Math
Imports Xunit

''' <summary>
''' The mod's actions as the host starts it: App.PedBehaviorScript is created with the scratch folder
''' as the game's folder (the current directory), frames run with StandIn, keys are pressed and
''' controls held; the stand-in's world, its log and the files the mod wrote are read back.
''' </summary>
<Collection("World")>
Public Class ModActionsTests
    Implements IDisposable

    ''' <summary>
    ''' An empty world and a scratch folder as the game's folder, the mod's clock on game time
    ''' (ModWorld).
    ''' </summary>
    Private ReadOnly w As New ModWorld()

    Public Sub Dispose() Implements IDisposable.Dispose
        w.Dispose()
    End Sub

    ''' <summary>
    ''' The script's hot key (StateHandle02..06) bound to a game control, as a player's setting would
    ''' bind it (for the keyboard and the pad): no file of the mod gives them a control.
    ''' </summary>
    Private Shared Sub BindHotKey(script As App.PedBehaviorScript, name As String, control As GTA.Control)
        Dim field = GetType(App.PedBehaviorScript).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim hotKey = DirectCast(field.GetValue(script), App.PedBehaviorScript.HotKey)
        hotKey.KeyboardControl = CType(CInt(control), Global.Game.Animation.controls)
        hotKey.ControllerControl = CType(CInt(control), Global.Game.Animation.controllerControls)
    End Sub

    ''' <summary>
    ''' Play dead (StateHandle02 toggles InteractionModes): the player lies in a death ragdoll; the
    ''' flowers key (StateHandle05) sends the bystander nearby to the player, who walks up and plays
    ''' the visit's animation.
    ''' </summary>
    <Fact>
    Public Sub PlayingDeadBringsABystanderToThePlayer()
        Dim script As App.PedBehaviorScript = w.StartMod()
        BindHotKey(script, "StateHandle02", GTA.Control.Talk)
        BindHotKey(script, "StateHandle05", GTA.Control.Cover)
        Dim bystander As Ped = ModWorld.Spawn(New Vector3(0, 12, 0))
        StandIn.RunFrames(5)

        ModWorld.Press(GTA.Control.Talk)
        StandIn.RunFrames(30)
        Dim player As EntityState = StandIn.GetState(GTA.Game.Player.Character.Handle)
        Assert.True(player.IsRagdoll, "the player plays dead")

        ModWorld.Press(GTA.Control.Cover)
        Dim visitor As EntityState = StandIn.GetState(bystander.Handle)
        ModWorld.RunUntil(600, Function() visitor.AnimDict = "#95522")
        Assert.True((visitor.Position - player.Position).Length() < 3, "the bystander came to the player: " & StandIn.Format(visitor.Position))
        Assert.Equal("#53508", visitor.AnimName)
    End Sub

    ''' <summary>
    ''' Playing dead while wanted (3 stars): the wanted level drops by one every 5 s; the kick key
    ''' (StateHandle06) sets the first bystander who sees the player on them; the robber
    ''' key (StateHandle04) sends the next one, who walks up, plays the robbery, takes money and flees.
    ''' </summary>
    <Fact>
    Public Sub PlayingDeadWhileWantedBystandersBeatAndRobThePlayer()
        Dim script As App.PedBehaviorScript = w.StartMod()
        BindHotKey(script, "StateHandle02", GTA.Control.Talk)
        BindHotKey(script, "StateHandle04", GTA.Control.Cover)
        BindHotKey(script, "StateHandle06", GTA.Control.Jump)
        Global.Game.Animation.SetMoney(1000, -1)
        GTA.Game.Player.WantedLevel = 3
        Dim fighter As Ped = ModWorld.Spawn(New Vector3(0, 12, 0))
        Dim robber As Ped = ModWorld.Spawn(New Vector3(0, -8, 0))
        StandIn.RunFrames(5)

        ModWorld.Press(GTA.Control.Talk)
        StandIn.RunFrames(30)
        ModWorld.Press(GTA.Control.Jump)
        Assert.Equal("FightAgainst #" & GTA.Game.Player.Character.Handle, StandIn.GetState(fighter.Handle).Task)
        ModWorld.Press(GTA.Control.Cover)
        Assert.True(ModWorld.RunUntil(400, Function() StandIn.GetState(robber.Handle).AnimDict = "#95726"), "the robbery")
        Assert.True(ModWorld.RunUntil(400, Function() StandIn.GetState(robber.Handle).Task.StartsWith("FleeFrom")), "the robber flees")
        Assert.True(Global.Game.Animation.GetMoney(-1) < 1000, "money taken")
        Assert.True(ModWorld.RunUntil(600, Function() GTA.Game.Player.WantedLevel = 0), "the wanted level drops")
    End Sub

    ''' <summary>
    ''' The developer spawn (its gate, TryStartup, always passes): Ctrl + NumPad0 spawns a ped of the
    ''' nearby male bystander's model (a nearer female one is passed over) ahead of the player, 10 m
    ''' up, with a task of its own.
    ''' </summary>
    <Fact>
    Public Sub CtrlNumPad0SpawnsACopyOfABystander()
        w.StartMod()
        World.CreatePed(New Model("a_f_y_tourist_01"), GTA.Game.Player.Character.Position + New Vector3(3, 4, 0))
        Dim bystander As Ped = World.CreatePed(New Model("a_m_m_business_01"), GTA.Game.Player.Character.Position + New Vector3(0, 9, 0))
        StandIn.RunFrames(5)
        Dim before As Integer = StandIn.AllStates().Count
        StandIn.KeyDown(Keys.ControlKey)
        StandIn.KeyDown(Keys.NumPad0)
        StandIn.RunFrame()
        StandIn.KeyUp(Keys.NumPad0)
        StandIn.KeyUp(Keys.ControlKey)
        StandIn.RunFrames(10)
        Dim spawned As EntityState = StandIn.AllStates().OrderBy(Function(e) e.Handle).Last()
        Assert.Equal(before + 1, StandIn.AllStates().Count)
        Assert.Equal(bystander.Model.Hash, spawned.ModelHash)
        Assert.True(spawned.Position.Z > GTA.Game.Player.Character.Position.Z + 5, StandIn.Format(spawned.Position))
        Assert.Contains(spawned.Task, {"Cower", "WanderAround"})
    End Sub

    ''' <summary>
    ''' Unregistered: taking on a preset's character (Ctrl + its hot key) first asks the registration
    ''' service, whose request goes to loopback only and is refused (failure subtitle #87736, not the
    ''' success one #87666; message box closed with Enter); the overlay then
    ''' freezes the player in its animation and is drawn until Backspace closes it. The character is
    ''' not taken on, and the next try brings the overlay back.
    ''' </summary>
    <Fact>
    Public Sub TheRegistrationOverlayIsShownAndClosedAndTheModStaysUnregistered()
        w.WritePreset("s_m_y_ranger_01")
        w.StartMod()
        Dim playerModel As Integer = GTA.Game.Player.Character.Model.Hash
        StandIn.RunFrames(5)

        StandIn.PressKey(Keys.Control Or Keys.F5)
        Assert.True(ModWorld.RunUntil(120, Function() ModWorld.Count("""#85934") > 0), "the refusal's message box")
        Assert.Contains("subtitle #87736 (1500 ms)", StandIn.Lines)
        Assert.DoesNotContain("subtitle #87666 (1500 ms)", StandIn.Lines)
        StandIn.PressKey(Keys.Return)
        Assert.True(ModWorld.RunUntil(120, Function() ModWorld.Count("""#81482""") > 0), "the overlay")
        Assert.Contains(StandIn.Lines, Function(l) l.StartsWith("rect 0.5,0.5 size 0.8,0.8"))
        Assert.Contains(StandIn.Lines, Function(l) l.StartsWith("anim ped #" & GTA.Game.Player.Character.Handle & " #81876 #81906"))
        StandIn.RunFrames(30)

        StandIn.PressKey(Keys.Back)
        StandIn.RunFrames(5)
        Dim shown As Integer = ModWorld.Count("""#81482""")
        StandIn.RunFrames(60)
        Assert.Equal(shown, ModWorld.Count("""#81482"""))
        Assert.Equal(playerModel, GTA.Game.Player.Character.Model.Hash)

        StandIn.PressKey(Keys.Control Or Keys.F5)
        Assert.True(ModWorld.RunUntil(60, Function() ModWorld.Count("""#81482""") > shown), "the overlay again")
        StandIn.RunFrames(30)
        Assert.Equal(playerModel, GTA.Game.Player.Character.Model.Hash)
        Assert.Null(StandIn.LastException)
    End Sub
End Class
