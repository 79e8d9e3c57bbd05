Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports GTA
Imports GTA.Math

''' <summary>
''' The mod in the stand-in's world, for the job tests: a scratch folder as the game's folder, the mod's
''' clock on game time, every script created as the host creates it. The jobs that wait behind the
''' registration check (becoming a preset's character, spawning it as a fighter) begin behind it:
''' TakeOn does what TryGrabEntity does once the check has let it on.
''' </summary>
Friend NotInheritable Class ModWorld
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly oldFolder As String = Environment.CurrentDirectory
    Private ReadOnly clockSlots As New Dictionary(Of FieldInfo, Object)
    Public Script As App.PedBehaviorScript

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance

    Public Sub New()
        StandIn.Reset()
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        Global.Game.Animation.IniPath = ""
        Dim start As Date = Date.Now.AddMilliseconds(-StandIn.GameTime)
        Dim gameClock As Func(Of Date) = Function() start.AddMilliseconds(StandIn.GameTime)
        For Each f In GetType(Clock).GetFields(BindingFlags.NonPublic Or BindingFlags.Static)
            If f.FieldType Is GetType(Func(Of Date)) Then
                clockSlots(f) = f.GetValue(Nothing)
                f.SetValue(Nothing, gameClock)
            End If
        Next
        ClearLists()
    End Sub

    ''' <summary>The script's lists are shared: a new game session starts them empty, and leaves none behind.</summary>
    Private Shared Sub ClearLists()
        For Each name As String In {"SpawnedEntities", "PendingItems", "ArchivedItems", "PropTrackers"}
            DirectCast(GetType(App.PedBehaviorScript).GetField(name, Flags).GetValue(Nothing), Collections.IList).Clear()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StandIn.Reset()
        ClearLists()
        For Each slot In clockSlots
            slot.Key.SetValue(Nothing, slot.Value)
        Next
        Environment.CurrentDirectory = oldFolder
    End Sub

    ''' <summary>A preset below the game's folder (the hidden pattern #418 the mod searches): the character of the given model, hot key F5.</summary>
    Public Sub WritePreset(modelName As String, ParamArray lines As String())
        Directory.CreateDirectory(Path.Combine(Folder, "presets"))
        Dim all As New List(Of String) From {"[#1266]", "#49338=" & New Model(modelName).Hash, "#49270=Ranger", "#17660=F5"}
        all.AddRange(lines)
        File.WriteAllLines(Path.Combine(Folder, "presets", "#418"), all)
    End Sub

    ''' <summary>Creates every script of the mod as the host does and keeps the mod's own.</summary>
    Public Function StartMod() As App.PedBehaviorScript
        For Each t As Type In GetType(App.PedBehaviorScript).Assembly.GetTypes()
            If Not t.IsSubclassOf(GetType(GTA.Script)) OrElse t.IsAbstract OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
            Dim s As Object = Activator.CreateInstance(t)
            If TypeOf s Is App.PedBehaviorScript Then Script = DirectCast(s, App.PedBehaviorScript)
        Next
        Return Script
    End Function

    ''' <summary>A field of the script (or its shared lists) by name.</summary>
    Public Function Field(name As String) As Object
        Return GetType(App.PedBehaviorScript).GetField(name, Flags).GetValue(Script)
    End Function

    ''' <summary>The preset of the given description, as the mod read it from its folder.</summary>
    Public Function Entry(title As String) As Menu2.ModManager.ModEntry
        Return DirectCast(Field("ConfigStore"), Menu2.ModManager).Entries.Find(Function(e) CStr(e.Description) = title)
    End Function

    ''' <summary>
    ''' Becomes the preset's character, beginning behind the registration check: what TryGrabEntity
    ''' does next (the preset on the player, the powered character kept in ArchivedItems).
    ''' </summary>
    Public Function TakeOn(entry As Menu2.ModManager.ModEntry) As App.PedBehaviorScript.PedContext
        Dim player As Ped = GTA.Game.Player.Character
        EntryAttacher.Attach(entry, player, False, False, False, True, 100, EntryAttacher.AttachAction)
        Dim context As New App.PedBehaviorScript.PedContext(GTA.Game.Player.Character, entry, DirectCast(Field("ActiveModelHandle"), PedTracking.PedSystem.Crowds), DirectCast(Field("DefaultProfile"), Global.Game.Animation.AttackProfile))
        GetType(App.PedBehaviorScript).GetField("LogWriter", Flags).SetValue(Script, entry)
        GetType(App.PedBehaviorScript).GetField("ArchiveHandle", Flags).SetValue(Script, context)
        DirectCast(Field("ArchivedItems"), List(Of App.PedBehaviorScript.PedContext)).Add(context)
        Return context
    End Function

    ''' <summary>Runs frames until the condition holds (at most the given number).</summary>
    Public Shared Function RunUntil(frames As Integer, condition As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To frames
            StandIn.RunFrame()
            If condition() Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Runs frames, each followed by the step OnTick runs for the character past the registration
    ''' check (the sweep's ScriptCalls.Target07), until the condition holds (at most the given number).
    ''' </summary>
    Public Shared Function RunCharacter(context As App.PedBehaviorScript.PedContext, frames As Integer, Optional until As Func(Of Boolean) = Nothing) As Boolean
        For i As Integer = 1 To frames
            StandIn.RunFrame()
            ScriptCalls.Run(context, ScriptCalls.Target07)
            If until IsNot Nothing AndAlso until() Then Return True
        Next
        Return False
    End Function

    ''' <summary>Holds a control for two frames, as a player's press.</summary>
    Public Shared Sub Press(control As GTA.Control)
        StandIn.HoldControl(control)
        StandIn.RunFrames(2)
        StandIn.HoldControl(control, False)
    End Sub

    Public Shared Function Count(text As String) As Integer
        SyncLock StandIn.Lines
            Return StandIn.Lines.FindAll(Function(l) l.Contains(text)).Count
        End SyncLock
    End Function

    Public Shared Function Spawn(offset As Vector3) As Ped
        Return World.CreatePed(New Model("a_m_y_hipster_01"), GTA.Game.Player.Character.Position + offset)
    End Function
End Class
