Imports System.IO

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        ''' <summary>
        ''' The start: the opening sequence (RunSequence2), the mod's ini in the game's folder, the
        ''' presets below that folder (the pattern ScanFolderFiles and SyncFolder search), the menus
        ''' and settings tables that the tick draws and the keys drive, the registration overlays,
        ''' the hot keys and the lists the ticks walk; then the poll interval, tick and key handler.
        ''' </summary>
        Public Sub New()
            RunSequence2()
            Dim folder As String = HashBuilder.Build(HashBuilder.SourceB)
            Dim ini As New IniStorage.IniFile("", HashBuilder.Build(HashBuilder.SourceA) & Path.DirectorySeparatorChar)
            Dim presets As New Menu2.ModManager()
            presets.ScanDirectory(folder, TextTable.Lookup(418, TextTable.Table), "", True, SearchOption.AllDirectories)
            RootKey = ini
            ConfigStore = presets
            ChannelHandle = New Random()
            SharedBuffer = New Game.Animation.dv()
            ActiveModelHandle = New PedTracking.PedSystem.Crowds(folder)
            ' The attack panel every character copies (ApplyProfile): the special attacks, each available
            ' and unbound until a preset's ini says otherwise (BindIni).
            DefaultProfile = New Game.Animation.AttackProfile("")
            Dim attacks As New Game.Animation.AttackProfile.AttackGroup()
            For Each attack As TSpecialAttack In [Enum].GetValues(GetType(TSpecialAttack))
                If attack <> TSpecialAttack.none Then attacks.Entries.Add(New Game.Animation.AttackProfile.AttackEntry With {.AttackId = attack})
            Next
            DefaultProfile.Groups.Add(attacks)
            CachedModelRef = New Menu.ScriptHost.Incidents.PedEffects(ini)
            SpawnHandle = New InteractionModes()

            ' The registration overlays get the title, product and amount as PedContext gives its own.
            OverlayHandleA = NewOverlay()
            OverlayHandleB = NewOverlay()

            ' The main menu lists the presets; the grab-style and carry-mode selectors hold the
            ' captions that ApplyGrabAnimation and ApplyCarryMode compare, in the order of
            ' TryGrabEntity's selector indices; MenuHandle2 holds the flight states the tick compares.
            Dim main As Menu.ScriptHost = NewMenu()
            For Each entry As Menu2.ModManager.ModEntry In presets.Entries
                presets.Populate(entry, main.AddItem(CStr(entry.Title), CStr(entry.Description), "", -1, False, entry))
            Next
            MenuHandle = main
            SaveHandle = NewMenu(1726, 1784, 1838)
            LoadHandle = NewMenu(1960, 2040, 2002, 2082, 2144, 2208)
            MenuHandle2 = NewMenu(18834, 18484, 18228, 17916)
            DefaultEvent = NewMenu()
            InputHandle = NewMenu()
            OverlayHandle = NewMenu()
            SessionHandle = New PedTracking.PedSystem.Entity2(CStr(LookupHashOne), main, ini)
            OverlayHandle2 = New PedTracking.PedSystem.Entity2(CStr(LookupHashOne), main, ini)
            ' BuildEntry stamps these after the overlay's prompts, so the closing key does not act on them.
            For Each host As Object In {main, SaveHandle, LoadHandle, MenuHandle2, DefaultEvent, InputHandle, OverlayHandle}
                OverlayHandleA.Menus.Add(DirectCast(host, Menu.ScriptHost))
            Next

            StateHandle02 = New HotKey()
            StateHandle03 = New HotKey()
            StateHandle04 = New HotKey()
            StateHandle05 = New HotKey()
            StateHandle06 = New HotKey()

            TransformHistory = New Generic.List(Of TTransformationType)
            TrackedBones = New Generic.List(Of GTA.Bone)
            NearbyPeds = New Generic.List(Of GTA.Ped)
            ScanResults = New Generic.List(Of PedRecord)
            DamagedIds = New Generic.List(Of Integer)
            ZoneMarkers = New Generic.List(Of Bootstrap)
            IsAwaitingConfirm = True
            IsSlowMotion = True
            IsOverlayVisible = True

            Interval = 10
            AddHandler Tick, AddressOf OnTick
            AddHandler KeyDown, AddressOf OnKeyDown
        End Sub

        Private Shared Function NewOverlay() As Menu.ScriptHost.Incidents
            Dim overlay As New Menu.ScriptHost.Incidents()
            overlay._logPath = LookupHashOne
            overlay._effectName = LookupHashFour
            overlay._bleedRate = 200
            Return overlay
        End Function

        Private Shared Function NewMenu(ParamArray captions As Integer()) As Menu.ScriptHost
            Dim host As New Menu.ScriptHost(CStr(LookupHashOne), False, False, True)
            For Each caption As Integer In captions
                host.AddItem(TextTable.GetText(caption, TextTable.Table), TextTable.GetText(caption, TextTable.Table))
            Next
            Return host
        End Function

        ''' <summary>
        ''' A hot key: a game control for the keyboard and one for the pad (None: unbound), tested
        ''' on the input the player last used.
        ''' </summary>
        Friend Class HotKey
            Public KeyboardControl As Game.Animation.controls = Game.Animation.controls.None
            Public ControllerControl As Game.Animation.controllerControls = Game.Animation.controllerControls.None

            Private Function Control() As Integer
                Return If(Game.Animation.IsUsingGamepad(), CInt(ControllerControl), CInt(KeyboardControl))
            End Function

            Public Function IsJustPressed() As Boolean
                Return Control() >= 0 AndAlso GTA.Game.IsDisabledControlJustPressed(0, CType(Control(), GTA.Control))
            End Function

            Public Function IsPressed() As Boolean
                Return Control() >= 0 AndAlso GTA.Game.IsDisabledControlPressed(0, CType(Control(), GTA.Control))
            End Function
        End Class
    End Class
End Namespace
