Imports System.IO
Imports System.Windows.Forms
Imports GTA
Imports Xunit

''' <summary>
''' The mod's jobs as the host runs it: every script of App.dll is created as the host creates it, in
''' a scratch folder that plays the game's folder (the current directory); frames run with StandIn,
''' controls are held, and the stand-in's log and the files the mod wrote are read back. Section and
''' key names are hidden strings, so files use their tokens. Applying a preset to the player, spawning
''' it as a fighter and flight all wait behind the registration check (OverlayHandleA), which the
''' stand-in's server refuses, so the requests are followed only up to that check.
''' </summary>
<Collection("World")>
Public Class ModJobsTests
    Implements IDisposable

    Private ReadOnly gameFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly previousFolder As String = Directory.GetCurrentDirectory()

    Public Sub New()
        StandIn.Reset()
        Directory.CreateDirectory(gameFolder)
        Directory.SetCurrentDirectory(gameFolder)
        Global.Game.Animation.IniPath = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StandIn.Reset()
        Directory.SetCurrentDirectory(previousFolder)
    End Sub

    ''' <summary>Creates every script of the mod as the host does and returns the mod's own.</summary>
    Private Shared Function StartMod() As App.PedBehaviorScript
        Dim main As App.PedBehaviorScript = Nothing
        For Each t As Type In GetType(App.PedBehaviorScript).Assembly.GetTypes()
            If Not t.IsSubclassOf(GetType(Script)) OrElse t.IsAbstract OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
            Dim s As Object = Activator.CreateInstance(t)
            If TypeOf s Is App.PedBehaviorScript Then main = DirectCast(s, App.PedBehaviorScript)
        Next
        Return main
    End Function

    ''' <summary>The mod's own ini, the one ini it writes in the game's folder (named after the product).</summary>
    Private ReadOnly Property ModIni As String
        Get
            Return Assert.Single(Directory.GetFiles(gameFolder, "*.ini"))
        End Get
    End Property

    ''' <summary>
    ''' A preset "Ranger" in a folder below the game's, named after the hidden pattern the mod searches
    ''' (#418); the default preset the mod adds goes beside the game's folder under that same name.
    ''' </summary>
    Private Function WritePreset() As String
        Dim preset As String = Path.Combine(gameFolder, "presets", "#418")
        Directory.CreateDirectory(Path.GetDirectoryName(preset))
        File.WriteAllLines(preset, {"[#1266]", "#49338=s_m_y_ranger_01", "#49270=Ranger", "#17660=F5"})
        Return preset
    End Function

    <Fact>
    Public Sub TheModStartsAndWritesItsIniAndTheDefaultPreset()
        StartMod()
        StandIn.RunFrames(30)

        Assert.DoesNotContain(StandIn.Lines, Function(l) l.StartsWith("exception "))
        ' The ini: the overlay's switch (#8408 under the main section #1266) and the request keys it polls.
        Dim ini As String() = File.ReadAllLines(ModIni)
        Assert.Equal({"[#1266]", "#8408=True"}, ini.Take(2))
        Assert.Contains("[#278]", ini)
        ' No preset in the folder: the default one is written there, its title the placeholder
        ' (#49338=#49352) and its hot key the default (#17660=#2220).
        Dim preset As String = Assert.Single(Directory.GetFiles(gameFolder), Function(f) File.ReadAllText(f).Contains("#49338=#49352"))
        Assert.Contains("[#1266]", File.ReadAllLines(preset))
        Assert.Contains("#17660=#2220", File.ReadAllLines(preset))
    End Sub

    <Fact>
    Public Sub ARequestInTheIniForAPresetIsPickedUp()
        Dim preset As String = WritePreset()
        StartMod()
        StandIn.RunFrames(5)
        ' The request to take on a preset (#388 under #278) names its file.
        File.WriteAllText(ModIni, File.ReadAllText(ModIni).Replace("#388=", "#388=" & preset))
        ' The mod looks at its requests once a second.
        Threading.Thread.Sleep(1100)
        StandIn.RunFrames(5)

        ' Taken: the request is cleared once the named preset is found.
        Assert.Contains("#388=", File.ReadAllLines(ModIni))
        Assert.DoesNotContain("#388=" & preset, File.ReadAllLines(ModIni))
    End Sub

    ''' <summary>The caption of the main menu's selected row as last drawn (the row under the white highlight).</summary>
    Private Shared Function SelectedRow() As String
        Dim lines As String() = StandIn.Lines.ToArray()
        For i As Integer = lines.Length - 2 To 0 Step -1
            If lines(i).StartsWith("rect ") AndAlso lines(i).EndsWith("size 0.25,0.027 rgba(255,255,255,200)") Then
                Return lines(i + 1).Split(""""c)(1)
            End If
        Next
        Return Nothing
    End Function

    Private Shared Sub Press(control As Integer)
        StandIn.HoldControl(CType(control, GTA.Control))
        StandIn.RunFrames(2)
        StandIn.HoldControl(CType(control, GTA.Control), False)
        StandIn.RunFrames(2)
    End Sub

    <Fact>
    Public Sub TheMainMenuOpensOnItsComboAndMoves()
        WritePreset()
        StartMod()
        StandIn.RunFrames(10)
        Assert.DoesNotContain(StandIn.Lines, Function(l) l.StartsWith("text ""#22"" at 0.013,0.022"))

        ' On the pad: RB held and X pressed (INPUT_FRONTEND_RB 206, INPUT_FRONTEND_X 203).
        StandIn.HoldControl(CType(206, GTA.Control))
        Press(203)
        StandIn.HoldControl(CType(206, GTA.Control), False)
        StandIn.RunFrames(5)
        ' Open: its title (#22) and the presets as rows, the first one selected.
        Assert.Contains(StandIn.Lines, Function(l) l.StartsWith("text ""#22"" at 0.013,0.022"))
        Assert.StartsWith("Ranger", SelectedRow())

        ' Down (INPUT_CELLPHONE_DOWN 173) selects the next row, the default preset (#49282).
        Press(173)
        Assert.Equal("#49282", SelectedRow())
    End Sub

    <Fact>
    Public Sub ASpawnRequestInTheIniIsPickedUpAndAnnounced()
        Dim preset As String = WritePreset()
        StartMod()
        StandIn.RunFrames(5)
        ' The request of category #320 names the preset (key #432 + category under #278).
        File.WriteAllText(ModIni, File.ReadAllText(ModIni).Replace("[#278]", "[#278]" & Environment.NewLine & "#432#320=" & preset))
        Threading.Thread.Sleep(1100)
        StandIn.RunFrames(5)

        Assert.Contains("#432#320=", File.ReadAllLines(ModIni))
        ' StopGrabbing's help (#20124 and the preset's description) comes before BuildEntry.
        Assert.Contains("help #20124Ranger (3000 ms)", StandIn.Lines)
    End Sub
End Class
