Imports System.IO
Imports System.Windows.Forms
Imports GTA
Imports Xunit
Imports MenuHost = Menu.ScriptHost

''' <summary>
''' The menu library (Menu.ScriptHost) as the mod drives it: its owner draws it every tick
''' (DrawDescriptions), passes its keys to HandleKey and opens or closes it with
''' RestoreSelection/SaveSelection. Row 1 of the first page is disabled.
''' </summary>
<Collection("World")>
Public Class MenuTests
    Private ReadOnly iniPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "menu.ini")

    Public Sub New()
        StandIn.Reset()
        Directory.CreateDirectory(Path.GetDirectoryName(iniPath))
        Global.Game.Animation.IniPath = iniPath
    End Sub

    ''' <summary>Two pages: A, B (disabled), C and D, E, F.</summary>
    Private Shared Function BuildMenu(title As String, rememberSelection As Boolean) As MenuHost
        Dim menu As New MenuHost(title, False, rememberSelection, True)
        menu.AddItem("a", "A")
        menu.AddItem("b", "B", disabled:=True)
        menu.AddItem("c", "C")
        menu.LastLine = New MenuHost.MenuPage("Second")
        menu.Lines.Add(DirectCast(menu.LastLine, MenuHost.MenuPage))
        menu.AddItem("d", "D")
        menu.AddItem("e", "E")
        menu.AddItem("f", "F")
        Return menu
    End Function

    Private Shared Function Selected(menu As MenuHost) As String
        Return CStr(menu.GetSelectedOption().Caption)
    End Function

    Private Shared Function Open(menu As MenuHost) As MenuHost
        menu.RestoreSelection()
        menu.DrawDescriptions()
        menu.CurrentLine = menu.Lines(0)
        menu.Lines(0).SelectedIndex = 0
        Return menu
    End Function

    <Fact>
    Public Sub KeysMoveSkipDisabledRowsAndWrapAcrossPages()
        Dim menu = Open(BuildMenu("Keys", False))

        Assert.Equal(MenuHost.menuResult.navigate, menu.HandleKey(Keys.Down))
        Assert.Equal("c", Selected(menu))
        menu.HandleKey(Keys.Up)
        Assert.Equal("a", Selected(menu))
        ' Up from the first row stays on the page and wraps to its last row.
        menu.HandleKey(Keys.Up)
        Assert.Equal("c", Selected(menu))

        menu.HandleKey(Keys.Right)
        Assert.Same(menu.Lines(1), menu.CurrentLine)
        Assert.Equal("d", Selected(menu))
        ' Right from the last page wraps to the first one, Left from the first to the last page's last row.
        menu.HandleKey(Keys.Right)
        Assert.Equal("a", Selected(menu))
        menu.HandleKey(Keys.Left)
        Assert.Same(menu.Lines(1), menu.CurrentLine)
        Assert.Equal("f", Selected(menu))

        Assert.Equal(MenuHost.menuResult.selectItem, menu.HandleKey(Keys.NumPad5))
        menu.CurrentLine = menu.Lines(0)
        menu.Lines(0).SelectedIndex = 1
        Assert.Equal(MenuHost.menuResult.none, menu.HandleKey(Keys.NumPad5))

        ' Closed, the menu takes no keys.
        menu.SaveSelection()
        Assert.Equal(MenuHost.menuResult.none, menu.HandleKey(Keys.Down))
        Assert.Equal(1, menu.Lines(0).SelectedIndex)
    End Sub

    <Fact>
    Public Sub PadCellphoneControlsMoveTheSelection()
        Dim menu = Open(BuildMenu("Pad", False))
        Dim down = CType(CInt(Global.Game.Animation.controls.INPUT_CELLPHONE_DOWN), GTA.Control)
        Dim right = CType(CInt(Global.Game.Animation.controls.INPUT_CELLPHONE_RIGHT), GTA.Control)

        StandIn.HoldControl(down)
        menu.DrawDescriptions()
        StandIn.RunFrame()
        ' Held, the control counts only on the frame it went down.
        menu.DrawDescriptions()
        StandIn.HoldControl(down, False)
        Assert.Equal("c", Selected(menu))

        StandIn.RunFrame()
        StandIn.HoldControl(right)
        menu.DrawDescriptions()
        Assert.Same(menu.Lines(1), menu.CurrentLine)
    End Sub

    <Fact>
    Public Sub PageAndRowAreSavedToTheIniAndRestored()
        Dim menu = Open(BuildMenu("Saved", True))
        menu.HandleKey(Keys.Right)
        menu.HandleKey(Keys.Down)
        menu.HandleKey(Keys.Down)
        Assert.Equal("f", Selected(menu))

        ' Saved once the selection has stood still for 200 ms.
        menu.DrawDescriptions()
        Threading.Thread.Sleep(250)
        menu.DrawDescriptions()
        Dim saved As New IniStorage.IniFile(iniPath)
        Assert.Equal(1, saved.ReadInt("Saved", "", -1, False))
        Assert.Equal(2, saved.ReadInt("Saved1", "", -1, False))

        Dim again = BuildMenu("Saved", True)
        again.RestoreSelection()
        again.DrawDescriptions()
        Assert.Same(again.Lines(1), again.CurrentLine)
        Assert.Equal("f", Selected(again))

        ' A menu that does not remember its selection ignores the ini.
        Dim other = BuildMenu("Saved", False)
        other.RestoreSelection()
        other.DrawDescriptions()
        Assert.Same(other.Lines(0), other.CurrentLine)
    End Sub
End Class
