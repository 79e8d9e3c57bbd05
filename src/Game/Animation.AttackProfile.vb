Imports System.Collections.Generic
Imports System.Drawing
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports GTA
Imports GTA.Math

Namespace Game
    Partial Module Animation
        ''' <summary>
        ''' A ped's attack profile and the panel that shows it: groups of attack entries, each with
        ''' the key it is bound to and whether it is available, drawn as textures (PrimaryTexture as
        ''' the background, SecondaryTexture for each entry at its Position and Size) while IsShown.
        ''' </summary>
        Public Class AttackProfile
            Public Class AttackEntry
                Public AttackId As Integer
                Public BoundKey As Keys = Keys.None
                Public IsAvailable As Boolean = True
                Public Size As Vector2
                Public Position As Vector2
            End Class

            Public Class AttackGroup
                Public Name As String = ""
                Public Entries As New List(Of AttackEntry)
            End Class

            ''' <summary>The values the profile hands back to its ped.</summary>
            Public Class ActorStats
                Public Value As Object
            End Class

            ''' <summary>The profiles registered for drawing.</summary>
            Public Shared ReadOnly Registered As New List(Of AttackProfile)

            Public Name As String
            Public Groups As New List(Of AttackGroup)
            Public Width As Double = 1.0
            Public Height As Double = 1.0
            Public AutoSize As Boolean = True
            Public ForeColor As Color = Color.White
            Public BackColor As Color = Color.Black
            Public Enabled As Boolean = True
            Public Opacity As Double = 1.0
            Public Scale As Double = 1.0
            Public PrimaryTexture As String = ""
            Public SecondaryTexture As String = ""
            Public State As Object
            Public Owner As Object
            Public Ini As IniStorage.IniFile
            Public Order As Integer
            Public Stats As ActorStats
            Public IsDirty As Boolean
            Public IsShown As Boolean
            Public IsClosing As Boolean
            Public IsPaused As Boolean
            Private _wasShown As Boolean

            Public Sub New(name As String)
                Me.Name = name
            End Sub

            Private _host As Menu.ScriptHost

            ''' <summary>The settings menu page that shows this profile, made on first use (titled Name).</summary>
            Public Function GetHost() As Menu.ScriptHost
                If _host Is Nothing Then _host = New Menu.ScriptHost(Name, False, False, True)
                Return _host
            End Function

            ''' <summary>Takes over the groups and entries of template (copies, so edits stay here).</summary>
            Public Sub CopyFrom(template As AttackProfile)
                If template Is Nothing Then Return
                Groups.Clear()
                For Each group As AttackGroup In template.Groups
                    Dim copy As New AttackGroup With {.Name = group.Name}
                    For Each entry As AttackEntry In group.Entries
                        copy.Entries.Add(New AttackEntry With {.AttackId = entry.AttackId, .BoundKey = entry.BoundKey, .IsAvailable = entry.IsAvailable, .Size = entry.Size, .Position = entry.Position})
                    Next
                    Groups.Add(copy)
                Next
                If Name = "" Then Name = template.Name
                IsDirty = True
            End Sub

            ''' <summary>The drawing order among the registered profiles (higher is drawn later).</summary>
            Public Sub SetOrder(order As Integer)
                Me.Order = order
                Registered.Sort(Function(a, b) a.Order.CompareTo(b.Order))
            End Sub

            Public Sub Register()
                If Not Registered.Contains(Me) Then Registered.Add(Me)
                Registered.Sort(Function(a, b) a.Order.CompareTo(b.Order))
            End Sub

            Public Sub Unregister()
                Registered.Remove(Me)
            End Sub

            Public Sub SetOwner(owner As Object)
                Me.Owner = owner
            End Sub

            ''' <summary>Reads each entry's key and availability from ini (section Name, keys Key&lt;id&gt;, Allow&lt;id&gt;).</summary>
            Public Sub BindIni(ini As IniStorage.IniFile)
                Me.Ini = ini
                If ini Is Nothing Then Return
                Dim section As String = If(Name = "", "Attacks", Name)
                For Each group As AttackGroup In Groups
                    For Each entry As AttackEntry In group.Entries
                        entry.BoundKey = ini.ReadKeys("Key" & entry.AttackId, section, entry.BoundKey)
                        entry.IsAvailable = ini.ReadBool("Allow" & entry.AttackId, section, entry.IsAvailable)
                    Next
                Next
                IsDirty = True
            End Sub

            ''' <summary>Writes each entry's key and availability into ini (the bound one when ini is Nothing) and saves it.</summary>
            Public Sub Save(ini As IniStorage.IniFile)
                If ini Is Nothing Then ini = Me.Ini
                If ini Is Nothing Then Return
                Dim section As String = If(Name = "", "Attacks", Name)
                For Each group As AttackGroup In Groups
                    For Each entry As AttackEntry In group.Entries
                        ini.WriteIniString("Key" & entry.AttackId, section, entry.BoundKey.ToString())
                        ini.WriteIniString("Allow" & entry.AttackId, section, CStr(entry.IsAvailable))
                    Next
                Next
                ini.SaveFile()
            End Sub

            ''' <summary>Readies the profile for use: fresh stats, nothing shown.</summary>
            Public Sub Initialize()
                Stats = New ActorStats With {.Value = State}
                IsShown = False
                IsClosing = False
                _wasShown = False
                IsDirty = True
            End Sub

            ''' <summary>The profile's result (its stats' value), read in the background.</summary>
            Public Function ReadAsync() As Task(Of Object)
                Return Task.Run(Function() If(Stats Is Nothing, State, Stats.Value))
            End Function

            Public Sub Show()
                IsShown = True
                IsClosing = False
                _wasShown = True
                IsDirty = True
            End Sub

            Public Sub Close()
                If IsShown Then IsClosing = True
            End Sub

            ''' <summary>True once the profile has been shown and closed again.</summary>
            Public ReadOnly Property IsFinished As Boolean
                Get
                    Return _wasShown AndAlso Not IsShown
                End Get
            End Property

            ''' <summary>True when an available entry carries attack id.</summary>
            Public Function HasFlag(id As Integer) As Boolean
                Return Find(id) IsNot Nothing AndAlso Find(id).IsAvailable
            End Function

            ''' <summary>The entry of attack id, or Nothing.</summary>
            Public Function Find(id As Integer) As AttackEntry
                For Each group As AttackGroup In Groups
                    For Each entry As AttackEntry In group.Entries
                        If entry.AttackId = id Then Return entry
                    Next
                Next
                Return Nothing
            End Function

            ''' <summary>The entry of attack id in profile; Nothing also while the ped has no profile yet (PedContext.New picks its first move before the profile load).</summary>
            Public Shared Function Find(profile As AttackProfile, id As Integer) As AttackEntry
                Return If(profile Is Nothing, Nothing, profile.Find(id))
            End Function

            ''' <summary>One frame: finishes a pending close and draws the panel while it is shown.</summary>
            Public Sub Update()
                If IsClosing Then
                    IsClosing = False
                    IsShown = False
                    IsDirty = True
                End If
                If IsShown AndAlso Enabled AndAlso Not IsPaused Then Draw()
            End Sub

            Private Sub Draw()
                Dim alpha As Integer = CInt(System.Math.Max(0.0, System.Math.Min(1.0, Opacity)) * 255)
                Dim w As Double = If(AutoSize, 1.0, Width) * Scale
                Dim h As Double = If(AutoSize, 1.0, Height) * Scale
                If PrimaryTexture <> "" Then
                    Dim size As New Size(CInt(w * UI.WIDTH / 2), CInt(h * UI.HEIGHT / 2))
                    UI.DrawTexture(PrimaryTexture, 0, 1, 100, New Point(UI.WIDTH \ 2, UI.HEIGHT \ 2), New PointF(0.5F, 0.5F), size, 0.0F, Color.FromArgb(alpha, BackColor))
                End If
                If SecondaryTexture = "" Then Return
                Dim index As Integer = 1
                For Each group As AttackGroup In Groups
                    For Each entry As AttackEntry In group.Entries
                        Dim tint As Color = If(entry.IsAvailable, ForeColor, BackColor)
                        Dim at As New Point(CInt(entry.Position.X * UI.WIDTH), CInt(entry.Position.Y * UI.HEIGHT))
                        Dim size As New Size(CInt(entry.Size.X * UI.WIDTH * Scale), CInt(entry.Size.Y * UI.HEIGHT * Scale))
                        UI.DrawTexture(SecondaryTexture, index, 2, 100, at, New PointF(0.5F, 0.5F), size, 0.0F, Color.FromArgb(alpha, tint))
                        index += 1
                    Next
                Next
            End Sub
        End Class
    End Module
End Namespace
