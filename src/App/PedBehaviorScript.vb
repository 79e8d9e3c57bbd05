' Holds a large block of shared and per-instance state for a GTA script, plus three methods that
' act on values stored under RootKey. ProcessPendingActions runs at most once per clock gap above
' 1000. On each such pass it may clear a stored value, ask for input and notify every non-null
' handle before its closing steps. ScanFolderFiles and SyncFolder read stored names and search one
' folder tree for files whose converted name matches. On a match they clear the stored value, send
' ActionA to the script and publish the matching ConfigStore entry.
Imports System.IO
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits GTA.Script

#Region "[Private: Variables]"
    ''' <summary>
    ''' Shared lookups run once when the type is first used, and every instance reads the same
    ''' values; LookupHashTwo and LookupHashThree come from the same index, 82.
    ''' </summary>
    Private Shared LookupHashOne As Object = TextTable.Lookup(22, TextTable.Table)
    Private Shared LookupHashTwo As Object = TextTable.Lookup(82, TextTable.Table)
    Private Shared LookupHashThree As Object = TextTable.Lookup(82, TextTable.Table)
    Private Shared LookupHashFour As Object = TextTable.Lookup(106, TextTable.Table)
    Private Shared DisplayLabel As Object = TextTable.Lookup(134, TextTable.Table)
    Private SessionToken As Object
    Private Shared IsDisabled As Boolean = True
    Private Shared ChannelHandle As Object
    ''' <summary>
    ''' Public and Shared, so code outside this class can set it; ProcessPendingActions sends it
    ''' ActionB and then ActionE when it is not Nothing.
    ''' </summary>
    Public Shared MenuHandle As Object = Nothing
    ''' <summary>
    ''' First argument to every FileQuery.Read and IniWriter.Write below, so every stored name and
    ''' flag these methods use is read from and cleared under this value.
    ''' </summary>
    Private RootKey As Object
    ''' <summary>
    ''' Throttle mark for ProcessPendingActions; it changes only on a pass that gets past the 1000
    ''' check.
    ''' </summary>
    Private LastCheckTime As Date
    Private Shared IsPaused As Boolean = False
    Private Shared IsActive As Boolean = False
    Private OverlayHandle As Object
    Private MenuHandle2 As Object
    Private PrimaryHotkey As Windows.Forms.Keys
    Private SecondaryHotkey As Windows.Forms.Keys
    Private LastInputState As Object
    Private PollIntervalMs As Short
    Private IsInputBlocked As Boolean
    Private LastInputTime As Date
    Private IsAwaitingConfirm As Boolean
    ''' <summary>
    ''' Source that ConfigReader2.Read searches by stored name in ScanFolderFiles and SyncFolder.
    ''' </summary>
    Private ConfigStore As Object
    Private Shared IsLogEnabled As Boolean = True
    Private InputHandle As Object
    Private Shared TrackedRecords As New Generic.List(Of Game.Animation.BlipRecord)
    Private Shared SharedBuffer As Object
    Private SessionHandle As Object
    Private Shared CachedModelRef As Object = Nothing
    Private Shared IsSpawnAllowed As Boolean = False
    Private Shared IsMissionActive As Boolean = False
    Private Shared IsDebugMode As Boolean = False
    Private Shared IsHudVisible As Boolean = True
    ''' <summary>
    ''' Shared tuning defaults; a value changed through any instance is seen by every instance.
    ''' </summary>
    Private Shared MaxSpawnCount As Integer = 250
    Private Shared CooldownFrames As Integer = 600
    Private Shared MinBlendFactor As Double = 0.05
    Private Shared MaxBlendFactor As Double = 0.5
    Private Shared TimerHandle As Object = TextTable.Lookup(166, TextTable.Table)
    Private Shared RetryLimit As Integer = 3
    Private Shared IsRecording As Boolean = False
    Private Shared IsHealthLocked As Boolean = False
    Private Shared IsNotificationOn As Boolean = True
    Private Shared IsTrailEnabled As Boolean = True
    Private Shared IsAutoSave As Boolean = True
    Private Shared IsFlagSet As Boolean = False
    Private Shared IsWarpEnabled As Boolean = True
    Private Shared SelectedModel As New GTA.Model
    Private Shared SelectedIndex As Integer = 0
    Private Shared EffectHandle As Object = TextTable.Lookup(214, TextTable.Table)
    Private Shared IsPreviewing As Boolean = False
    Private IsSelectionDirty As Boolean
    Private Shared FrameBudget As Integer = 55
    Private Shared NextAutosaveTime As Date
    Private Shared ComboStep As Short = 0
    Private IsCombatLocked As Boolean
    Private Shared IsCameraLocked As Boolean = True
    Private Shared IsTrafficOff As Boolean = False
    Private IsFrozen As Boolean
    Private IsCrouching As Boolean
    Private Shared StackDepth As Integer = 4
    Private Shared IsAimLocked As Boolean = True
    Private Shared WalkSpeedScale As Single = 0.2F

    ''' <summary>
    ''' Scale factors start at 1, while BounceScale starts negative at -0.45.
    ''' </summary>
    Private Shared GravityScale As Double = 1
    Private Shared JumpScale As Double = 1
    Private Shared SpeedScale As Double = 1
    Private Shared AccelScale As Double = 1
    Private Shared DecelScale As Double = 1

    Private Shared SteerScale As Single = 1

    Private Shared BrakeScale As Double = 1
    Private Shared TurnScale As Double = 1
    Private Shared DragScale As Double = 1
    Private Shared LiftScale As Double = 1
    Private Shared DownforceScale As Double = 1
    Private Shared BounceScale As Double = -0.45
    ''' <summary>
    ''' Altitude bounds default to the range -10 to 40.
    ''' </summary>
    Private Shared MaxAltitude As Double = 40
    Private Shared MinAltitude As Double = -10
    Private CurrentAltitude As Double
    Private IsAltitudeHeld As Boolean
    Private Shared AimSensitivity As Double = 1.5
    Private OverlayHandle2 As Object
    Private StateHandle02 As Object
    Private StateHandle03 As Object
    Private StateHandle04 As Object
    Private StateHandle05 As Object
    Private StateHandle06 As Object
    Private StateHandle07 As Object
    Private StateHandle08 As Object
    Private StateHandle09 As Object
    Private StateHandle10 As Object
    Private StateHandle11 As Object
    Private StateHandle12 As Object
    Private StateHandle13 As Object
    Private StateHandle14 As Object
    Private StateHandle15 As Object
    Private StateHandle16 As Object
    Private StateHandle17 As Object
    Private StateHandle18 As Object
    ''' <summary>
    ''' Unlike the other numbered StateHandle fields, this one is Shared, so all instances hold one
    ''' value.
    ''' </summary>
    Private Shared StateHandle19 As Object
    Private StateHandle20 As Object
    Private StateHandle21 As Object
    Private StateHandle22 As Object
    Private StateHandle23 As Object
    Private StateHandle24 As Object
    Private StateHandle25 As Object
    Private StateHandle26 As Object
    Private StateHandle27 As Object
    Private StateHandle28 As Object
    Private StateHandle29 As Object
    Private StateHandle30 As Object
    Private StateHandle31 As Object
    Private StateHandle32 As Object
    Private StateHandle33 As Object
    Private StateHandle34 As Object
    Private StateHandle35 As Object
    Private IsTargetLocked As Boolean
    Private IsVehicleMode As Boolean
    Private IsWaypointSet As Boolean
    Private ActiveEntry As Object
    ''' <summary>
    ''' Shared lists created with New at type load are never Nothing, and all instances add to the
    ''' same list.
    ''' </summary>
    Private Shared SpawnedEntities As New Generic.List(Of PedContext)
    Private Shared PendingItems As New Generic.List(Of PedContext)
    Private Shared ScanCounter As Short = 0
    Private Shared IsScanning As Boolean = False
    Private IsSessionOpen As Boolean
    Private TargetHandle As Object
    Private Shared LastTargetHandle As Object = Nothing
    Private IsWeaponDrawn As Boolean
    Private IsReloading As Boolean
    Private IsAiming As Boolean
    Private CurrentMode As TTransformationType

    Private _currentTransformation As TTransformationType

    Private ModeIndex As Byte
    Private LastTimestamp As Date

    Private ModeHandle As Object

    ''' <summary>
    ''' Instance lists declared without New stay Nothing until assigned, so code must assign them
    ''' before adding to them.
    ''' </summary>
    Private TransformHistory As Generic.List(Of TTransformationType)

    Private BasePosition As Vector3

    Private EndPosition As Vector3

    Private RouteHandle As Object

    Private IsActive2 As Boolean
    Private PendingTransforms As Generic.List(Of TTransformationType)
    Private CameraHandle As Object
    Private CameraTargetHandle As Object
    Private ElapsedSeconds As Double
    Private StartTime As Date
    Private EndTime As Date
    Private ResumeTime As Date

    Private FrameIds As Generic.List(Of Integer)

    Private SpawnedIds As Generic.List(Of Integer)

    Private SpawnOffset As Vector3
    Private SpawnedProps As Generic.List(Of GTA.Prop)
    Private PropHandle As Object
    Private HeadingDegrees As Double
    Private PitchDegrees As Double
    Private SeatIndex As Integer
    Private AimPoint As Vector3
    Private ShakeAmount As Double
    Private ShakeDecay As Double
    Private Shared SavedTargets As New Generic.List(Of SavedTarget)
    Private TrackedBones As Generic.List(Of GTA.Bone)
    Private BoneIndex As Integer
    Private BoneCount As Integer
    Private Shared RouteWaypoints As New Generic.List(Of RouteWaypoint)
    Private Shared ItemChanges As New Generic.List(Of PedContext.DecalEffect)
    Private Shared GroupSlots As New Generic.List(Of GroupSlot)
    Private GroupHandle As Object
    Private IsGroupLocked As Boolean
    Private SpawnHandle As Object
    Private IsSpawnPending As Boolean
    Private NearbyPeds As Generic.List(Of GTA.Ped)
    Private LastPedScan As Date
    Private PedLimit As Integer
    Private DistanceThreshold As Double
    Private DamageCount As Integer
    Private DamagedIds As Generic.List(Of Integer)
    Private ZoneMarkers As Generic.List(Of Bootstrap)
    Private ZoneEnterTime As Date
    Private ZoneExitTime As Date
    Private ZoneCheckTime As Date
    Private ScanResults As Generic.List(Of PedRecord)
    Private Shared ObjectRecords As New Generic.List(Of Game.Animation.EntityHolder)
    Private Shared PedActions As New Generic.List(Of LightPulse)
    Private IsPedLocked As Boolean
    Private IsPedVisible As Boolean
    Private IsPedArmed As Boolean
    Private IsPedInvincible As Boolean
    Private IsPedCrouched As Boolean
    Private IsPedInVehicle As Boolean
    Private IsPedFleeing As Boolean
    Private IsPedDead As Boolean
    Private Shared ArchivedItems As New Generic.List(Of PedContext)
    Private Shared ConvoyMembers As New Generic.List(Of ConvoyMember)
    Private Shared PropTrackers As New Generic.List(Of AttackState)
    Private Shared PropCacheHandle As Object = TextTable.Lookup(252, TextTable.Table)
    Private Shared TrackedEntities As New Generic.List(Of GTA.Entity)
    Private Shared NextScanTime As Date
    Private Shared IsScanEnabled As Boolean = False
    Private IsScanQueued As Boolean
    Private IsScanComplete As Boolean
    Private Shared IsScanStarted As Boolean = False
    Private Shared IsScanAborted As Boolean = False
    Private Shared IsScanFailed As Boolean = False
    Private IsScanRetrying As Boolean
    Private ScanProgress As Double
    Private LastScanTime As Date
    Private IsSaveRequested As Boolean
    Private SaveTime As Date
    Private IsSaveDone As Boolean
    Private LoadHandle As Object
    Private IsLoadRequested As Boolean
    Private IsLoadDone As Boolean
    Private IsLoadFailed As Boolean
    Private LoadTime As Date
    Private RetryTime As Date
    Private RetryCount As Short
    Private FirstRetryTime As Date
    Private IsRetryEnabled As Boolean
    Private LastRetryTime As Date
    Private IsRetryLocked As Boolean
    Private RetryDelay As Double
    Private RetryAttempts As Integer
    Private IsRetryPending As Boolean
    Private PendingSince As Date
    Private FailureCount As Short
    Private FailureTime As Date
    Private RecoveryTime As Date
    Private ExpiryTime As Date
    Private CurrentWeapon As GTA.Native.WeaponHash
    Private WeaponDamage As Double
    Private WeaponAimPoint As Vector3
    Private Shared GlobalTimeScale As Double = 1
    Private IsSlowMotion As Boolean
    Private ScreenPosition As Vector2

    Private ScreenScaleX As Double

    Private ScreenScaleY As Double

    Private Shared OriginPoint As Vector3
    Private CursorPosition As Vector2
    Private OverlayColor As Drawing.Color
    Private BorderColor As Drawing.Color
    Private OverlayAlpha As Double
    Private BorderWidth As Double
    Private IsOverlayVisible As Boolean
    Private OverlayTime As Date
    Private Shared OverlayHandleB As Object
    ''' <summary>
    ''' Friend and Shared, so any code in the same assembly reads and writes one value for all
    ''' instances.
    ''' </summary>
    Friend Shared SharedContext As Object
#End Region

#Region "[Private: Methods]"
    ''' <summary>
    ''' The closing three writes pass the same table indices (308, 320, 334) that SyncFolder
    ''' compares its category against.
    ''' </summary>
    Friend Sub ProcessPendingActions()
        ' The clock gap since LastCheckTime goes through TimeSpanMath.Total and must be above
        ' 1000. For example, a total of 999 or exactly 1000 returns with nothing changed, while
        ' 1001 continues.
        Dim currentTime As Date = ClockHelper.Read(ClockHelper.Source)
        Dim elapsed As TimeSpan = TimeMath.Subtract(currentTime, LastCheckTime, TimeMath.Handler)
        Dim isDue As Boolean = TimeSpanMath.Total(elapsed, TimeSpanMath.Handler) > 1000
        If Not isDue Then
            Return
        End If

        ' The clock is read a second time rather than reusing currentTime, so the stored mark is
        ' the moment of this second read.
        LastCheckTime = ClockHelper.Read(ClockHelper.Source)
        ' A reset is due only when the value stored under section 278, key 290 compares equal
        ' (result 0) to the value built from HashBuilder.SourceA.
        Dim needsReset As Boolean = NativeInput.Compare(FileQuery.Read(RootKey, TextTable.Lookup(278, TextTable.Table), TextTable.Lookup(290, TextTable.Table), "", True, FileQuery.Reader), HashBuilder.Build(HashBuilder.SourceA), False, NativeInput.Comparer) = 0
        If needsReset Then
            ' Writing an empty string back consumes the match, so the next due pass does not reset
            ' again unless the value is stored once more.
            IniWriter.Write(RootKey, TextTable.Lookup(278, TextTable.Table), TextTable.Lookup(290, TextTable.Table), "", IniWriter.Writer)
            MessageSender.Send(Me, MessageSender.ActionA)
            ' A refusal returns here and also skips the ActionF message and the three closing
            ' writes. Those run only on passes with no reset, or with a reset the user accepts.
            Dim isDeclined As Boolean = Not InputQuery.Query(True, InputQuery.Handler)
            If isDeclined Then
                Return
            End If

            ' Handles are notified in a fixed order: resolved session, DefaultEvent, InputHandle,
            ' OverlayHandle, MenuHandle2, MenuHandle. Each one that is Nothing is skipped, and the
            ' others still run.
            MessageSender.Send(HandleResolver.Resolve(SessionHandle, HandleResolver.Resolver), MessageSender.ActionB)
            If DefaultEvent IsNot Nothing Then
                MessageSender.Send(DefaultEvent, MessageSender.ActionB)
            End If
            If InputHandle IsNot Nothing Then
                MessageSender.Send(InputHandle, MessageSender.ActionB)
            End If
            If OverlayHandle IsNot Nothing Then
                MessageSender.Send(OverlayHandle, MessageSender.ActionC)
            End If
            If MenuHandle2 IsNot Nothing Then
                MessageSender.Send(MenuHandle2, MessageSender.ActionD)
            End If
            ' MenuHandle gets two messages, ActionB before ActionE.
            If MenuHandle IsNot Nothing Then
                MessageSender.Send(MenuHandle, MessageSender.ActionB)
                MessageSender.Send(MenuHandle, MessageSender.ActionE)
            End If
        End If

        ' Reached on every due pass without a reset, and on a reset the user accepts.
        MessageSender.Send(Me, MessageSender.ActionF)
        FileWriterHelper.Write(Me, TextTable.Lookup(308, TextTable.Table), FileWriterHelper.Writer)
        FileWriterHelper.Write(Me, TextTable.Lookup(320, TextTable.Table), FileWriterHelper.Writer)
        FileWriterHelper.Write(Me, TextTable.Lookup(334, TextTable.Table), FileWriterHelper.Writer)
    End Sub

    ''' <summary>
    ''' Secondary matches are checked before primary ones, and each branch clears its own stored
    ''' name once a file matches.
    ''' </summary>
    Friend Sub ScanFolderFiles()
        Dim primaryName As String
        Dim secondaryName As String
        Dim folder As DirectoryInfo
        Dim files As FileInfo()
        Dim entry As Menu2.ModManager.ModEntry
        Dim matchesSecondary As Boolean
        Dim matchesPrimary As Boolean

        ' Both names are read once, before the loop, and converted with Converter.Primary. The
        ' primary name is read with the flag False and the secondary name with the flag True.
        primaryName = Converter.Convert(FileQuery.Read(RootKey, TextTable.Lookup(350, TextTable.Table), TextTable.Lookup(278, TextTable.Table), "", False, FileQuery.Reader), Converter.Primary)
        secondaryName = Converter.Convert(FileQuery.Read(RootKey, TextTable.Lookup(388, TextTable.Table), TextTable.Lookup(278, TextTable.Table), "", True, FileQuery.Reader), Converter.Primary)
        ' With both names empty the folder is never searched. One non-empty name is enough to
        ' scan.
        If NativeInput.Compare(primaryName, "", False, NativeInput.Comparer) = 0 AndAlso NativeInput.Compare(secondaryName, "", False, NativeInput.Comparer) = 0 Then
            Return
        End If

        ' The folder comes from HashBuilder.SourceB and is searched through all subdirectories
        ' with the pattern at index 418.
        folder = New DirectoryInfo(HashBuilder.Build(HashBuilder.SourceB))
        files = DirectorySearch.Find(folder, TextTable.Lookup(418, TextTable.Table), SearchOption.AllDirectories, DirectorySearch.Finder)
        ' The loop has no exit, and the names are local copies. Clearing the stored value
        ' therefore does not stop later files in the same pass from matching and repeating the
        ' write, message and publish.
        For index As Integer = 0 To files.Length - 1
            Dim file As FileInfo = files(index)
            ' An empty secondary name never matches, so each file falls through to the primary
            ' check.
            If NativeInput.Compare(secondaryName, "", False, NativeInput.Comparer) = 0 Then
                matchesSecondary = False
            Else
                ' The file name goes through Converter.Secondary and then Converter.Primary, so
                ' both sides of the comparison share the Primary form.
                matchesSecondary = NativeInput.Compare(Converter.Convert(Converter.Convert(file, Converter.Secondary), Converter.Primary), secondaryName, False, NativeInput.Comparer) = 0
            End If

            ' A file that matches the secondary name never gets a primary check in this pass, even
            ' when both names are set.
            If matchesSecondary Then
                IniWriter.Write(RootKey, TextTable.Lookup(388, TextTable.Table), TextTable.Lookup(278, TextTable.Table), "", IniWriter.Writer)
                MessageSender.Send(Me, MessageSender.ActionA)
                ' The stored secondary value is already cleared here, so if no entry is found
                ' nothing is published and the name is still gone.
                entry = ConfigReader2.Read(ConfigStore, secondaryName, ConfigReader2.Reader)
                If entry IsNot Nothing Then
                    NotifyPublisher.Publish(Me, entry, NotifyPublisher.Handler1)
                End If
            Else
                ' Example: primaryName "a" with secondaryName empty; each file whose converted
                ' name equals "a" takes this branch.
                If NativeInput.Compare(primaryName, "", False, NativeInput.Comparer) <> 0 Then
                    matchesPrimary = NativeInput.Compare(Converter.Convert(Converter.Convert(file, Converter.Secondary), Converter.Primary), primaryName, False, NativeInput.Comparer) = 0
                Else
                    matchesPrimary = False
                End If

                If matchesPrimary Then
                    IniWriter.Write(RootKey, TextTable.Lookup(350, TextTable.Table), TextTable.Lookup(278, TextTable.Table), "", IniWriter.Writer)
                    MessageSender.Send(Me, MessageSender.ActionA)
                    ' The primary branch publishes Nothing as the entry with Handler1 and does no
                    ' ConfigStore lookup.
                    NotifyPublisher.Publish(Me, Nothing, NotifyPublisher.Handler1)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The stored key name is built from the table value at index 432 and the converted category,
    ''' so each category has its own stored name.
    ''' </summary>
    Friend Sub SyncFolder(ByVal category As String)
        Dim hasValue As Boolean
        Dim storedName As String
        Dim folder As DirectoryInfo
        Dim files As FileInfo()
        Dim entry As Menu2.ModManager.ModEntry

        ' This first read uses the flag False and only tests for a non-empty value; an empty value
        ' returns before any folder search.
        hasValue = NativeInput.Compare(FileQuery.Read(RootKey, BlipFactory.Create(TextTable.Lookup(432, TextTable.Table), Converter.Convert(category, Converter.Primary), BlipFactory.Creator), TextTable.Lookup(278, TextTable.Table), "", False, FileQuery.Reader), "", False, NativeInput.Comparer) <> 0
        If Not hasValue Then
            Return
        End If

        ' The name actually matched against files is read again with the flag True and converted
        ' with Converter.Primary.
        storedName = Converter.Convert(FileQuery.Read(RootKey, BlipFactory.Create(TextTable.Lookup(432, TextTable.Table), Converter.Convert(category, Converter.Primary), BlipFactory.Creator), TextTable.Lookup(278, TextTable.Table), "", True, FileQuery.Reader), Converter.Primary)
        folder = New DirectoryInfo(HashBuilder.Build(HashBuilder.SourceB))
        files = DirectorySearch.Find(folder, TextTable.Lookup(418, TextTable.Table), SearchOption.AllDirectories, DirectorySearch.Finder)
        ' Every file in the tree is checked and the loop never exits early, so several matching
        ' files repeat the clear, message and publish.
        For index As Integer = 0 To files.Length - 1
            Dim file As FileInfo = files(index)
            ' Files are compared in the same Secondary-then-Primary converted form as in
            ' ScanFolderFiles.
            Dim isMatch As Boolean = NativeInput.Compare(Converter.Convert(Converter.Convert(file, Converter.Secondary), Converter.Primary), storedName, False, NativeInput.Comparer) = 0
            If isMatch Then
                IniWriter.Write(RootKey, BlipFactory.Create(TextTable.Lookup(432, TextTable.Table), Converter.Convert(category, Converter.Primary), BlipFactory.Creator), TextTable.Lookup(278, TextTable.Table), "", IniWriter.Writer)
                MessageSender.Send(Me, MessageSender.ActionA)
                ' When no ConfigStore entry has this name, the stored value has still been cleared
                ' but no handler runs.
                entry = ConfigReader2.Read(ConfigStore, storedName, ConfigReader2.Reader)
                If entry IsNot Nothing Then
                    ' The parameter is ByVal, so this reassignment does not change the caller's
                    ' string. The conversion repeats on each match.
                    category = Converter.Convert(category, Converter.Primary)
                    ' The category picks the handler: index 320 gives Handler2, 308 gives Handler3
                    ' and 334 gives Handler4. Any other category clears the stored value and sends
                    ' ActionA but publishes nothing.
                    If NativeInput.Compare(category, TextTable.Lookup(320, TextTable.Table), False, NativeInput.Comparer) = 0 Then
                        NotifyPublisher.Publish(Me, entry, NotifyPublisher.Handler2)
                    ElseIf NativeInput.Compare(category, TextTable.Lookup(308, TextTable.Table), False, NativeInput.Comparer) = 0 Then
                        NotifyPublisher.Publish(Me, entry, NotifyPublisher.Handler3)
                    ElseIf NativeInput.Compare(category, TextTable.Lookup(334, TextTable.Table), False, NativeInput.Comparer) = 0 Then
                        NotifyPublisher.Publish(Me, entry, NotifyPublisher.Handler4)
                    End If
                End If
            End If
        Next
    End Sub
#End Region

End Class
End Namespace
