Imports System.IO
Imports System.Windows.Forms
Imports GTA
Imports PedTracking
Imports Xunit

''' <summary>
''' A settings table (PedSystem.Entity2) as the mod builds one for a character: its variables are
''' read from the character's ini when added, a row selected in the table's menu (the key reaches
''' it through KeyDispatcher.ToOverlay) prompts for a new value on the on-screen keyboard, and the
''' value is written to the ini at once.
''' </summary>
<Collection("World")>
Public Class SettingsTableTests
    Private ReadOnly iniPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "character.ini")

    Public Sub New()
        StandIn.Reset()
        Directory.CreateDirectory(Path.GetDirectoryName(iniPath))
        File.WriteAllLines(iniPath, {"[Flight]", "Speed=5"})
    End Sub

    Private Function NewTable(ByRef speed As Integer) As PedSystem.Entity2
        Dim table As New PedSystem.Entity2("Character", New Menu.ScriptHost("Main", False, False, True), New IniStorage.IniFile(iniPath))
        table.AddVariable("Speed", "", speed, PedSystem.Entity2.TVarType.integerVar, "Flight")
        Return table
    End Function

    <Fact>
    Public Sub AnEditedValueIsSavedToTheIniAndReadByANewTable()
        Dim speed As Integer = 1
        Dim table = NewTable(speed)
        Assert.Equal(5, speed)

        Dim menu = table.GetHost()
        menu.RestoreSelection()
        menu.DrawDescriptions()
        StandIn.KeyboardAnswers.Enqueue("42")
        KeyDispatcher.Dispatch(table, Keys.NumPad5, KeyDispatcher.ToOverlay)
        Assert.Equal("42", CStr(menu.GetSelectedOption().Value))

        Dim reread As Integer = 1
        NewTable(reread)
        Assert.Equal(42, reread)
    End Sub
End Class
