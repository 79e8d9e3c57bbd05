' Part of the stand-in for the game's script host API (v2): GTA.Game, GTA.Player and GTA.Model.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports GTA.Math
Imports GTA.Native

Namespace GTA
    Public NotInheritable Class Game
        Private Sub New()
        End Sub

        Private Shared _fadedOut As Boolean

        Friend Shared Sub Clear()
            _fadedOut = False
            IsPaused = False
            Player.ClearWanted()
        End Sub

        Public Shared ReadOnly Property Player As Player
            Get
                Return New Player()
            End Get
        End Property

        Public Shared ReadOnly Property GameTime As Integer
            Get
                Return StandIn.GameTime
            End Get
        End Property

        Public Shared ReadOnly Property FrameCount As Integer
            Get
                Return StandIn.Frame
            End Get
        End Property

        Public Shared ReadOnly Property LastFrameTime As Single
            Get
                Return StandIn.FrameSeconds * StandIn.TimeScale
            End Get
        End Property

        Public Shared Property TimeScale As Single
            Get
                Return StandIn.TimeScale
            End Get
            Set(value As Single)
                If StandIn.TimeScale <> value Then StandIn.Log("timescale", value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                StandIn.TimeScale = value
            End Set
        End Property

        ''' <summary>
        ''' Here this is a plain flag that pauses nothing (Game.Clear resets it); in the library,
        ''' setting it pauses the game itself.
        ''' </summary>
        Public Shared Property IsPaused As Boolean

        Public Shared ReadOnly Property IsScreenFadedOut As Boolean
            Get
                Return _fadedOut
            End Get
        End Property

        Public Shared ReadOnly Property IsScreenFadedIn As Boolean
            Get
                Return Not _fadedOut
            End Get
        End Property

        ''' <summary>
        ''' The flag flips at once and the time is only logged; in the game the fade runs for that
        ''' many milliseconds, so IsScreenFadedOut turns true only once it ends.
        ''' </summary>
        Public Shared Sub FadeScreenOut(time As Integer)
            _fadedOut = True
            StandIn.Log("fade", "out " & time)
        End Sub

        Public Shared Sub FadeScreenIn(time As Integer)
            _fadedOut = False
            StandIn.Log("fade", "in " & time)
        End Sub

        Public Shared Function IsKeyPressed(key As Keys) As Boolean
            Return StandIn.IsKeyHeld(key)
        End Function

        ''' <summary>
        ''' The control group index is ignored and disabling controls is not modelled, so the
        ''' disabled-control checks below answer exactly as these do; in the game, a control
        ''' disabled this frame reads as not pressed here but still pressed through the disabled
        ''' checks.
        ''' </summary>
        Public Shared Function IsControlPressed(index As Integer, control As Control) As Boolean
            Return StandIn.HeldControls.Contains(CInt(control))
        End Function

        Public Shared Function IsControlJustPressed(index As Integer, control As Control) As Boolean
            Return StandIn.ControlJustPressed(CInt(control))
        End Function

        Public Shared Function IsDisabledControlPressed(index As Integer, control As Control) As Boolean
            Return IsControlPressed(index, control)
        End Function

        Public Shared Function IsDisabledControlJustPressed(index As Integer, control As Control) As Boolean
            Return IsControlJustPressed(index, control)
        End Function

        ''' <summary>The on-screen keyboard: answered from StandIn.KeyboardAnswers (none queued: cancelled, Nothing).</summary>
        Public Shared Function GetUserInput(windowTitle As WindowTitle, defaultText As String, maxLength As Integer) As String
            StandIn.Log("keyboard", windowTitle.ToString() & " default """ & defaultText & """ max " & maxLength)
            ' The queued answer comes back at once; the library's version keeps the script
            ' yielding frame by frame until the on-screen keyboard closes.
            Dim answer As String = StandIn.TakeKeyboardAnswer()
            If answer IsNot Nothing AndAlso answer.Length > maxLength AndAlso maxLength > 0 Then answer = answer.Substring(0, maxLength)
            StandIn.Log("keyboard", If(answer Is Nothing, "cancelled", "entered """ & answer & """"))
            Return answer
        End Function

        Public Shared Function GetUserInput(defaultText As String, maxLength As Integer) As String
            Return GetUserInput(WindowTitle.FMMC_KEY_TIP8, defaultText, maxLength)
        End Function

        Public Shared Function GetUserInput(maxLength As Integer) As String
            Return GetUserInput(WindowTitle.FMMC_KEY_TIP8, "", maxLength)
        End Function

        ''' <summary>
        ''' Only logged; the library plays the named frontend sound.
        ''' </summary>
        Public Shared Sub PlaySound(soundFile As String, soundSet As String)
            StandIn.Log("sound", soundFile & " " & soundSet)
        End Sub

    End Class

    Public NotInheritable Class Player
        Public ReadOnly Property Character As Ped
            Get
                Return New Ped(StandIn.PlayerPedHandle)
            End Get
        End Property

        Public ReadOnly Property Handle As Integer
            Get
                Return 0
            End Get
        End Property

        Private Shared _wanted As Integer

        Friend Shared Sub ClearWanted()
            _wanted = 0
        End Sub

        Public Property WantedLevel As Integer
            Get
                Return _wanted
            End Get
            Set(value As Integer)
                If _wanted <> value Then StandIn.Log("wanted", value.ToString())
                _wanted = value
            End Set
        End Property

        Public ReadOnly Property IsDead As Boolean
            Get
                Return Character.IsDead
            End Get
        End Property

        Public ReadOnly Property IsAlive As Boolean
            Get
                Return Not IsDead
            End Get
        End Property

        ''' <summary>
        ''' Game.Player builds a new Player on each read. WantedLevel is kept in a shared field, so
        ''' it survives between reads, but this flag lives on the instance, so a value set through
        ''' one Game.Player read is gone on the next and nothing else reads it; in the library,
        ''' setting it turns the player's control on or off in the game.
        ''' </summary>
        Public Property CanControlCharacter As Boolean = True

        Public Property IsInvincible As Boolean
            Get
                Return Character.IsInvincible
            End Get
            Set(value As Boolean)
                Character.IsInvincible = value
            End Set
        End Property

        Public Shared Operator =(a As Player, b As Player) As Boolean
            Return (a Is Nothing) = (b Is Nothing)
        End Operator

        Public Shared Operator <>(a As Player, b As Player) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Player
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return 0
        End Function
    End Class

    Public Structure Model
        Private ReadOnly _hash As Integer

        Private Shared ReadOnly _names As New Dictionary(Of Integer, String)
        Private Shared ReadOnly _kinds As New Dictionary(Of Integer, EntityKind)
        Private Shared ReadOnly _classes As New Dictionary(Of Integer, String)

        Public Sub New(hash As Integer)
            _hash = hash
        End Sub

        Public Sub New(name As String)
            _hash = HashOf(name)
        End Sub

        Public Sub New(hash As PedHash)
            _hash = CInt(hash)
        End Sub

        Public Sub New(hash As VehicleHash)
            _hash = CInt(hash)
        End Sub

        ''' <summary>The game's name hash (Jenkins one-at-a-time of the lower-case name).</summary>
        Friend Shared Function HashOf(name As String) As Integer
            If name Is Nothing Then Return 0
            Dim h As UInteger = 0
            For Each ch As Char In name.ToLowerInvariant()
                h = CUInt((CULng(h) + CULng(AscW(ch) And &HFF)) And &HFFFFFFFFUL)
                h = CUInt((CULng(h) + (CULng(h) << 10)) And &HFFFFFFFFUL)
                h = h Xor (h >> 6)
            Next
            h = CUInt((CULng(h) + (CULng(h) << 3)) And &HFFFFFFFFUL)
            h = h Xor (h >> 11)
            h = CUInt((CULng(h) + (CULng(h) << 15)) And &HFFFFFFFFUL)
            Dim r As Integer = CInt(If(h > Integer.MaxValue, CLng(h) - 4294967296L, CLng(h)))
            SyncLock _names
                If Not _names.ContainsKey(r) Then _names(r) = name
            End SyncLock
            Return r
        End Function

        ''' <summary>Tells the stand-in what a model is (kind, and for vehicles its class: car, bike, bicycle, quadbike, heli, plane, boat, train).</summary>
        Public Shared Sub Define(name As String, kind As EntityKind, Optional vehicleClass As String = "car")
            Dim h As Integer = HashOf(name)
            SyncLock _names
                _kinds(h) = kind
                _classes(h) = vehicleClass
            End SyncLock
        End Sub

        Friend Shared Sub Remember(hash As Integer, kind As EntityKind)
            SyncLock _names
                If Not _kinds.ContainsKey(hash) Then _kinds(hash) = kind
            End SyncLock
        End Sub

        Friend Shared Function Describe(hash As Integer) As String
            SyncLock _names
                Dim n As String = Nothing
                If _names.TryGetValue(hash, n) Then Return n
            End SyncLock
            Return "0x" & hash.ToString("X8")
        End Function

        Friend Shared Function IsAnimal(hash As Integer) As Boolean
            SyncLock _names
                Dim c As String = Nothing
                Return _classes.TryGetValue(hash, c) AndAlso c = "animal"
            End SyncLock
        End Function

        Private Function Kind() As EntityKind?
            SyncLock _names
                Dim k As EntityKind
                If _kinds.TryGetValue(_hash, k) Then Return k
            End SyncLock
            Return Nothing
        End Function

        Private Function VClass() As String
            SyncLock _names
                Dim c As String = Nothing
                If _classes.TryGetValue(_hash, c) Then Return c
            End SyncLock
            Return "car"
        End Function

        Public ReadOnly Property Hash As Integer
            Get
                Return _hash
            End Get
        End Property

        ''' <summary>
        ''' IsValid, IsInCdImage and IsLoaded here only test for a nonzero hash, so any made-up name
        ''' counts as valid, present and loaded; the library asks the game, which rejects unknown
        ''' models and reports whether loading has finished.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return _hash <> 0
            End Get
        End Property

        Public ReadOnly Property IsInCdImage As Boolean
            Get
                Return _hash <> 0
            End Get
        End Property

        Public ReadOnly Property IsLoaded As Boolean
            Get
                Return _hash <> 0
            End Get
        End Property

        Public ReadOnly Property IsPed As Boolean
            Get
                Dim k = Kind()
                ' A hash never given a kind through Define or Remember counts as a ped here, while
                ' vehicles and props must be declared first; in the game the model itself decides.
                Return _hash <> 0 AndAlso (Not k.HasValue OrElse k.Value = EntityKind.Ped)
            End Get
        End Property

        Public ReadOnly Property IsVehicle As Boolean
            Get
                Dim k = Kind()
                Return k.HasValue AndAlso k.Value = EntityKind.Vehicle
            End Get
        End Property

        Private Function IsClass(c As String) As Boolean
            Return IsVehicle AndAlso VClass() = c
        End Function

        Public ReadOnly Property IsCar As Boolean
            Get
                Return IsClass("car")
            End Get
        End Property

        Public ReadOnly Property IsBike As Boolean
            Get
                Return IsClass("bike")
            End Get
        End Property

        Public ReadOnly Property IsBicycle As Boolean
            Get
                Return IsClass("bicycle")
            End Get
        End Property

        Public ReadOnly Property IsQuadbike As Boolean
            Get
                Return IsClass("quadbike")
            End Get
        End Property

        Public ReadOnly Property IsHelicopter As Boolean
            Get
                Return IsClass("heli")
            End Get
        End Property

        Public ReadOnly Property IsTrain As Boolean
            Get
                Return IsClass("train")
            End Get
        End Property

        Public Sub Request()
            StandIn.Note("REQUEST_MODEL " & Describe(_hash))
        End Sub

        ''' <summary>
        ''' Returns at once, since IsLoaded is true for any nonzero hash; the library keeps yielding
        ''' until the model loads or the timeout in milliseconds runs out.
        ''' </summary>
        Public Function Request(timeout As Integer) As Boolean
            Request()
            Return IsLoaded
        End Function

        Public Sub MarkAsNoLongerNeeded()
            StandIn.Note("SET_MODEL_AS_NO_LONGER_NEEDED " & Describe(_hash))
        End Sub

        ''' <summary>
        ''' Fixed boxes by declared kind stand in for the model's real bounds: vehicles 2 by 4.5 by
        ''' 1.5, props 0.5 on each side, anything else 0.6 by 0.4 by 1.8.
        ''' </summary>
        Public Function GetDimensions() As Vector3
            Dim k = Kind()
            If k.HasValue AndAlso k.Value = EntityKind.Vehicle Then Return New Vector3(2, 4.5F, 1.5F)
            If k.HasValue AndAlso k.Value = EntityKind.Prop Then Return New Vector3(0.5F, 0.5F, 0.5F)
            Return New Vector3(0.6F, 0.4F, 1.8F)
        End Function

        ''' <summary>
        ''' The box is always centred on the origin, e.g. a vehicle gives (-1, -2.25, -0.75) to (1,
        ''' 2.25, 0.75); the library returns the model's own extents, which need not be symmetric.
        ''' </summary>
        Public Sub GetDimensions(ByRef minimum As Vector3, ByRef maximum As Vector3)
            Dim d As Vector3 = GetDimensions()
            minimum = d * -0.5F
            maximum = d * 0.5F
        End Sub

        Public Shared Widening Operator CType(hash As Integer) As Model
            Return New Model(hash)
        End Operator

        Public Shared Widening Operator CType(name As String) As Model
            Return New Model(name)
        End Operator

        Public Shared Widening Operator CType(hash As PedHash) As Model
            Return New Model(hash)
        End Operator

        Public Shared Widening Operator CType(hash As VehicleHash) As Model
            Return New Model(hash)
        End Operator

        Public Shared Operator =(a As Model, b As Model) As Boolean
            Return a.Hash = b.Hash
        End Operator

        Public Shared Operator <>(a As Model, b As Model) As Boolean
            Return a.Hash <> b.Hash
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Model AndAlso DirectCast(obj, Model).Hash = _hash
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _hash
        End Function

        Public Overrides Function ToString() As String
            Return "0x" & _hash.ToString("X8")
        End Function
    End Structure
End Namespace
