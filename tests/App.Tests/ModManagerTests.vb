Imports System.IO
Imports System.Windows.Forms
Imports GTA
Imports Menu2
Imports Xunit

''' <summary>
''' The character presets (Menu2.ModManager) on the stand-in's world. Ini section and key names are
''' hidden strings, so the preset files use their tokens: "#1266" is the main section, "#49338" the
''' title (a model hash), "#49270" the description, "#17660" the hot key, "#49652"+n a prop slot and
''' "#49948"+n a clothing slot. The folder pattern is the hidden token "#45410"; the default preset is
''' written under its replacement "#49212".
''' </summary>
<Collection("World")>
Public Class ModManagerTests
    Private Const Pattern As String = "#45410"
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Presets")

    Public Sub New()
        StandIn.Reset()
    End Sub

    Private Sub WritePreset(modelHash As Integer)
        Directory.CreateDirectory(folder)
        File.WriteAllLines(Path.Combine(folder, Pattern), {
            "[#1266]",
            "#49338=" & modelHash,
            "#49270=Ranger",
            "#17660=F5",
            "[#496521]",
            "#49338=prop_cs_hat",
            "#49668=31086",
            "#49684=0.1",
            "#49712=0",
            "#49740=0.2",
            "#49768=0",
            "#49796=90",
            "#49824=0",
            "[#499481]",
            "#49926=3",
            "#49968=5",
            "#49990=1"})
    End Sub

    <Fact>
    Public Sub AnEmptyFolderGetsTheDefaultPreset()
        Dim manager As New ModManager()
        manager.ScanDirectory(folder, Pattern, "")

        Assert.True(File.Exists(Path.Combine(folder, "#49212")))
        Dim entry As ModManager.ModEntry = Assert.Single(manager.Entries)
        Assert.Equal("", CStr(entry.Title))
        Assert.Empty(entry.Properties)
        Assert.Empty(entry.Colors)
    End Sub

    <Fact>
    Public Sub APresetIsReadAppliedToThePlayerAndRemoved()
        Dim presetModel As Integer = New Model("s_m_y_ranger_01").Hash
        WritePreset(presetModel)
        Dim manager As New ModManager()
        manager.ScanDirectory(folder, Pattern, "")

        ' The preset read (the default one is added beside it).
        Dim entry As ModManager.ModEntry = manager.FindByKey(Keys.F5)
        Assert.NotNull(entry)
        Assert.Same(entry, manager.FindByName(Path.Combine(folder, Pattern)))
        Assert.Equal("Ranger", CStr(entry.Description))
        Dim prop As ModManager.ModEntry.AttachedProp = Assert.Single(entry.Properties)
        Assert.Equal("prop_cs_hat", CStr(prop.ModelName))
        Assert.Equal(31086, prop.BoneIndex)
        Assert.Equal(0.1F, prop.Offset.X, 3)
        Assert.Equal(0.2F, prop.Offset.Z, 3)
        Assert.Equal(90.0F, prop.Rotation.Y, 3)
        Dim clothing As ModManager.ModEntry.Rgb = Assert.Single(entry.Colors)
        Assert.Equal({3, 5, 1}, {clothing.Red, clothing.Green, clothing.Blue})

        ' Applied: the player's model changes, the prop hangs on the head, the clothing is set.
        Dim playerModel As Integer = GTA.Game.Player.Character.Model.Hash
        Assert.True(entry.AttachProps(GTA.Game.Player.Character, delay:=0))
        Dim player As Ped = GTA.Game.Player.Character
        Assert.Equal(presetModel, player.Model.Hash)
        Dim hat As Prop = DirectCast(prop.Entity, Prop)
        Assert.True(hat.Exists())
        Assert.Equal(New Model("prop_cs_hat").Hash, hat.Model.Hash)
        Assert.True(hat.IsAttachedTo(player))
        Assert.Contains(StandIn.Lines, Function(l) l.Contains("component 3 drawable 5 texture 1"))

        ' Removed: the model is given back and the prop is gone.
        entry.DetachProps()
        Assert.Equal(playerModel, GTA.Game.Player.Character.Model.Hash)
        Assert.False(hat.Exists())
    End Sub
End Class
