Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports GTA.Math
Imports IniStorage
Imports Xunit

''' <summary>
''' Exercises IniFile through reopen cycles: each fact writes or reads through one instance, then
''' builds a fresh instance on the same path to see what reached the file. xUnit builds a new class
''' instance for every fact, so each fact gets its own file under a new temp folder name. The facts
''' cover defaults written back on a miss, case-insensitive lookup, typed round trips, malformed
''' text falling back to the caller's default, and SaveFile dropping keys that were not read.
''' </summary>
Public Class IniFileTests
    Private ReadOnly path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "test.ini")

    Private Function Reopen() As IniFile
        Return New IniFile(path)
    End Function

    <Fact>
    Public Sub MissingKeyReturnsTheDefaultAndWritesItBack()
        Dim ini = Reopen()
        Assert.Equal(7, ini.ReadInt("Count", "Main", 7))
        Assert.Equal("abc", ini.ReadString("Name", "Main", "abc"))
        Assert.True(ini.ReadBool("On", "Main", True))
        Assert.True(ini.ReadBool("Off", "Main", True, defaultIfNotFound:=False))
        Assert.Equal(Keys.F5, ini.ReadKeys("Key", "Main", Keys.F5))

        ' A fresh instance proves the defaults were stored; "main" and "NAME" still match, so
        ' section and key lookup ignore case, and the new defaults (1, "x", False, A) are not
        ' used.
        Dim again = Reopen()
        Assert.Equal(7, again.ReadInt("Count", "main", 1))
        Assert.Equal("abc", again.ReadString("NAME", "Main", "x"))
        Assert.True(again.ReadBool("On", "Main", False))
        Assert.Equal(Keys.F5, again.ReadKeys("Key", "Main", Keys.A))
    End Sub

    <Fact>
    Public Sub ValuesRoundTrip()
        Dim ini = Reopen()
        ini.WriteVector3("Pos", "Main", New Vector3(1.5F, -2.25F, 3))
        ini.WriteIniColor("Tint", "Main", Color.FromArgb(200, 10, 20, 30))
        ini.WriteIniString("Key", "Main", Keys.NumPad4.ToString())
        ini.WriteIniString("Speed", "Main", CStr(2.75))
        ini.WriteIniString("Count", "Main", "42")
        ini.WriteIniString("On", "Main", CStr(True))
        ' The second write to Count replaces the first, so the read below returns 43.
        ini.WriteIniString("Count", "Main", "43")

        Dim again = Reopen()
        Dim pos = again.ReadVector3("Pos", "Main", New Vector3())
        ' Comparing as arrays checks all three components exactly, not just one.
        Assert.Equal(New Single() {1.5F, -2.25F, 3}, New Single() {pos.X, pos.Y, pos.Z})
        Assert.Equal(Color.FromArgb(200, 10, 20, 30).ToArgb(), again.ReadColor("Tint", "Main", Color.Black).ToArgb())
        Assert.Equal(Keys.NumPad4, again.ReadKeys("Key", "Main", Keys.A))
        Assert.Equal(2.75, again.ReadDouble("Speed", "Main", 0))
        Assert.Equal(43, again.ReadInt("Count", "Main", 0))
        Assert.True(again.ReadBool("On", "Main", False))
    End Sub

    <Fact>
    Public Sub MalformedValuesReturnTheDefault()
        Dim ini = Reopen()
        ' Each value is malformed: a vector with two parts, a color channel of 300, an unknown key
        ' name, non-numeric text and a non-integer.
        ini.WriteIniString("Pos", "Main", "1;2")
        ini.WriteIniString("Tint", "Main", "1;2;300;4")
        ini.WriteIniString("Key", "Main", "NoSuchKey")
        ini.WriteIniString("Speed", "Main", "fast")
        ini.WriteIniString("Count", "Main", "2.5")

        Dim pos = ini.ReadVector3("Pos", "Main", New Vector3(4, 5, 6))
        Assert.Equal(4.0F, pos.X)
        Assert.Equal(Color.Red.ToArgb(), ini.ReadColor("Tint", "Main", Color.Red).ToArgb())
        Assert.Equal(Keys.F1, ini.ReadKeys("Key", "Main", Keys.F1))
        Assert.Equal(1.5, ini.ReadDouble("Speed", "Main", 1.5))
        Assert.Equal(9, ini.ReadInt("Count", "Main", 9))
        ' A failed read leaves the stored text as it was instead of writing the default over it.
        Assert.Equal("1;2", ini.GetIniString("Pos", "Main", ""))
    End Sub

    <Fact>
    Public Sub SaveFileKeepsOnlyTheKeysThatWereRead()
        Dim ini = Reopen()
        ini.WriteIniString("Kept", "One", "1")
        ini.WriteIniString("Dropped", "One", "2")
        ini.WriteIniString("Other", "Two", "3")

        Dim again = Reopen()
        again.ReadInt("Kept", "One", 0)
        ' Only Kept was read on this instance, so Dropped and Other are removed, while the empty
        ' [Two] section header stays.
        again.SaveFile()

        Assert.Equal(New String() {"[One]", "Kept=1", "[Two]"}, File.ReadAllLines(path))
    End Sub
End Class
