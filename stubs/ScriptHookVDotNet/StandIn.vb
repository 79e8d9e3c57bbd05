' Part of the stand-in for the game's script host API (v2): the controller the host program and the
' tests drive (frames, keys, controls, on-screen keyboard answers) and the in-memory world it keeps
' (attachments, animations, ragdolls, revives, the player's model, contact and ray tests).
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports GTA.Math

Namespace GTA
    ''' <summary>
    ''' Keeps an in-memory world of entities, keyed by integer handle, and drives it one frame at a
    ''' time. RunFrame advances the millisecond clock by FrameSeconds times TimeScale, moves free
    ''' entities, runs every registered script, then copies the held controls so the just-pressed
    ''' and just-released tests can compare them, and finally releases keys pressed with PressKey.
    ''' KeyDown, KeyUp and HoldControl write the shared input sets that scripts read. Positions and
    ''' rotations of attached or seated entities are not stored: they are worked out on demand by
    ''' following the attachment or vehicle chain, at most eight levels deep. Each animation is kept
    ''' as a start time, speed and base phase, and its current phase is computed from GameTime; a
    ''' ped also has a slot for a secondary anim and one for an anim that is fading out. Reset,
    ''' which the shared constructor runs, always leaves one player ped at (0, 0, 1).
    ''' </summary>
    Public Enum EntityKind
        Ped
        Vehicle
        Prop
    End Enum

    ''' <summary>The state of one entity of the in-memory world, found by its handle.</summary>
    Public Class EntityState
        Public Kind As EntityKind
        Public Handle As Integer
        Public ModelHash As Integer
        Public Position As Vector3
        Public Rotation As Vector3
        Public Velocity As Vector3
        Public Health As Integer = 200
        Public MaxHealth As Integer = 200
        Public Dead As Boolean
        Public AttachedTo As Integer
        Public AttachBone As Integer
        Public AttachOffset As Vector3
        Public AttachRotation As Vector3
        Public AnimDict As String
        Public AnimName As String
        Public AnimStart As Integer
        Public AnimDuration As Integer
        Public AnimFlags As Integer
        Public AnimSpeed As Single = 1
        Public AnimPhase As Single
        ''' <summary>The ped's secondary-task anim (flag 32, e.g. upper body): it plays beside the main one, not over it.</summary>
        Public Upper As EntityState
        ''' <summary>The anim (main or secondary) that a new one replaced: it blends out (still playing) until FadeUntil, as in the game.</summary>
        Public Fading As EntityState
        Public FadeUntil As Integer
        Public Visible As Boolean = True
        Public Alpha As Integer = 255
        Public Frozen As Boolean
        Public Collision As Boolean = True
        Public Gravity As Boolean = True
        Public Invincible As Boolean
        Public Persistent As Boolean
        Public CanRagdoll As Boolean = True
        Public RagdollUntil As Integer = Integer.MinValue
        Public GettingUpUntil As Integer = Integer.MinValue
        Public BlockPermanentEvents As Boolean
        Public VehicleHandle As Integer
        Public Seat As Integer = -3
        Public Task As String = ""
        Public Weapons As New Dictionary(Of Integer, Integer)
        Public CurrentWeapon As Integer = -1569615261
        Public ConfigFlags As New Dictionary(Of Integer, Boolean)
        Public MaxSpeed As Single
        Public EngineHealth As Single = 1000
        Public BodyHealth As Single = 1000
        Public PetrolTankHealth As Single = 1000
        Public Speed As Single
        Public HasCollided As Boolean
        Public IsPlayer As Boolean
        Public Dimensions As Vector3
        Public MoveTarget As Vector3?
        Public MoveSpeed As Single

        ''' <summary>As the game tells it: the sex in the second part of the ped model's name (a_f_..., mp_f_... female; _m_ male); a model of no known name stands male.</summary>
        Public ReadOnly Property IsMale As Boolean
            Get
                Dim parts As String() = Model.Describe(ModelHash).Split("_"c)
                Return parts.Length < 2 OrElse Not String.Equals(parts(1), "f", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Public ReadOnly Property IsRagdoll As Boolean
            Get
                Return StandIn.GameTime < RagdollUntil
            End Get
        End Property
    End Class

    ''' <summary>The host's side of the stand-in: frames, input, the world and the log of what a player sees.</summary>
    Public NotInheritable Class StandIn
        Private Sub New()
        End Sub

        Public Shared Frame As Integer
        Private Shared _time As Double = 10000
        Public Shared FrameSeconds As Single = 1.0F / 60.0F
        Public Shared TimeScale As Single = 1
        Public Shared ReadOnly Scripts As New List(Of Script)
        Public Shared ReadOnly Entities As New Dictionary(Of Integer, EntityState)
        Public Shared ReadOnly HeldKeys As New HashSet(Of Keys)
        ''' <summary>Controls held, by the game's control index (GTA.Control value).</summary>
        Public Shared ReadOnly HeldControls As New HashSet(Of Integer)
        Private Shared ReadOnly _lastControls As New HashSet(Of Integer)
        ''' <summary>Answers for the on-screen keyboard, taken in order; Nothing means the player cancelled.</summary>
        Public Shared ReadOnly KeyboardAnswers As New Queue(Of String)
        Public Shared ReadOnly Lines As New List(Of String)
        Public Shared ReadOnly Natives As New List(Of String)
        Public Shared Event Logged As Action(Of Integer, String)
        ''' <summary>The last exception a script threw (the host aborted the script, as the game's host does).</summary>
        Public Shared LastException As Exception
        Friend Shared NextHandle As Integer = 1000
        Friend Shared PlayerPedHandle As Integer
        Public Shared GroundZ As Single = 0
        Public Shared AnimLength As Integer = 2000
        Friend Shared ReadOnly Lock As New Object

        Shared Sub New()
            Reset()
        End Sub

        Public Shared ReadOnly Property GameTime As Integer
            Get
                Return CInt(System.Math.Floor(_time))
            End Get
        End Property

        ''' <summary>Empties the world (a player ped at the origin stays), the log, the input and the scripts.</summary>
        Public Shared Sub Reset()
            SyncLock Lock
                For Each s In Scripts.ToArray()
                    s.Abort()
                Next
                Scripts.Clear()
                Entities.Clear()
                HeldKeys.Clear()
                _releaseAfterFrame.Clear()
                HeldControls.Clear()
                LastInputWasPad = False
                _lastControls.Clear()
                KeyboardAnswers.Clear()
                Lines.Clear()
                Natives.Clear()
                Frame = 0
                _time = 10000
                TimeScale = 1
                World.Clear()
                Game.Clear()
                Native.Function.Clear()
                Dim p = NewEntity(EntityKind.Ped, Model.HashOf("player_zero"), New Vector3(0, 0, 1), False)
                p.IsPlayer = True
                PlayerPedHandle = p.Handle
            End SyncLock
        End Sub

        ''' <summary>Appends a line of what a player would see or hear and raises Logged.</summary>
        Public Shared Sub Log(kind As String, details As String)
            If Script.CurrentAborted Then Return
            Dim line As String = kind & " " & details
            SyncLock Lines
                Lines.Add(line)
            End SyncLock
            RaiseEvent Logged(Frame, line)
        End Sub

        Friend Shared Sub Note(text As String)
            SyncLock Natives
                If Natives.Count >= 20000 Then Natives.RemoveRange(0, 10000)
                Natives.Add(text)
            End SyncLock
        End Sub

        Friend Shared Sub AdvanceTime(ms As Double)
            _time += ms
        End Sub

        ''' <summary>One frame: time goes on, the world moves, key and tick events reach the scripts.</summary>
        Public Shared Sub RunFrame()
            Frame += 1
            Dim dt As Double = FrameSeconds * TimeScale
            _time += dt * 1000
            StepWorld(CSng(dt))
            For Each s In Scripts.ToArray()
                s.RunFrame()
            Next
            _lastControls.Clear()
            _lastControls.UnionWith(HeldControls)
            Dim ups As Keys()
            SyncLock _releaseAfterFrame
                ups = _releaseAfterFrame.ToArray()
                _releaseAfterFrame.Clear()
            End SyncLock
            For Each k In ups
                KeyUp(k)
            Next
        End Sub

        Public Shared Sub RunFrames(count As Integer)
            For i As Integer = 1 To count
                RunFrame()
            Next
        End Sub

        ''' <summary>Presses a key (with its Ctrl/Shift/Alt flags): KeyDown reaches every script on the next frame,
        ''' the key is held during that frame and released (KeyUp) after it.</summary>
        Public Shared Sub PressKey(key As Keys)
            KeyDown(key)
            SyncLock _releaseAfterFrame
                _releaseAfterFrame.Add(key)
            End SyncLock
        End Sub

        Public Shared Sub KeyDown(key As Keys)
            LastInputWasPad = False
            For Each k In KeysOf(key)
                HeldKeys.Add(k)
            Next
            For Each s In Scripts.ToArray()
                s.QueueKey(True, New KeyEventArgs(key Or Modifiers()))
            Next
        End Sub

        Public Shared Sub KeyUp(key As Keys)
            For Each k In KeysOf(key)
                HeldKeys.Remove(k)
            Next
            For Each s In Scripts.ToArray()
                s.QueueKey(False, New KeyEventArgs(key Or Modifiers()))
            Next
        End Sub

        Private Shared ReadOnly _releaseAfterFrame As New List(Of Keys)

        Private Shared Function KeysOf(key As Keys) As List(Of Keys)
            Dim list As New List(Of Keys)
            If (key And Keys.KeyCode) <> Keys.None Then list.Add(key And Keys.KeyCode)
            If (key And Keys.Control) <> 0 Then list.Add(Keys.ControlKey)
            If (key And Keys.Shift) <> 0 Then list.Add(Keys.ShiftKey)
            If (key And Keys.Alt) <> 0 Then list.Add(Keys.Menu)
            Return list
        End Function

        Private Shared Function Modifiers() As Keys
            Dim m As Keys = Keys.None
            If HeldKeys.Contains(Keys.ShiftKey) OrElse HeldKeys.Contains(Keys.LShiftKey) Then m = m Or Keys.Shift
            If HeldKeys.Contains(Keys.ControlKey) OrElse HeldKeys.Contains(Keys.LControlKey) Then m = m Or Keys.Control
            If HeldKeys.Contains(Keys.Menu) OrElse HeldKeys.Contains(Keys.LMenu) Then m = m Or Keys.Alt
            Return m
        End Function

        ''' <summary>True when the player's last input was a control (a pad) rather than a key.</summary>
        Public Shared LastInputWasPad As Boolean

        Public Shared Sub HoldControl(control As Control, Optional held As Boolean = True)
            If held Then
                If HeldControls.Add(CInt(control)) Then LastInputWasPad = True
            Else
                HeldControls.Remove(CInt(control))
            End If
        End Sub

        Friend Shared Function ControlJustPressed(control As Integer) As Boolean
            Return HeldControls.Contains(control) AndAlso Not _lastControls.Contains(control)
        End Function

        Friend Shared Function ControlJustReleased(control As Integer) As Boolean
            Return Not HeldControls.Contains(control) AndAlso _lastControls.Contains(control)
        End Function

        Friend Shared Function IsKeyHeld(key As Keys) As Boolean
            Dim k As Keys = key And Keys.KeyCode
            If HeldKeys.Contains(k) Then Return True
            Select Case k
                Case Keys.ShiftKey : Return HeldKeys.Contains(Keys.LShiftKey) OrElse HeldKeys.Contains(Keys.RShiftKey)
                Case Keys.ControlKey : Return HeldKeys.Contains(Keys.LControlKey) OrElse HeldKeys.Contains(Keys.RControlKey)
                Case Keys.Menu : Return HeldKeys.Contains(Keys.LMenu) OrElse HeldKeys.Contains(Keys.RMenu)
            End Select
            Return False
        End Function

        ''' <summary>The next answer of the on-screen keyboard (Nothing: cancelled, as when none is queued).</summary>
        Friend Shared Function TakeKeyboardAnswer() As String
            If KeyboardAnswers.Count = 0 Then Return Nothing
            Return KeyboardAnswers.Dequeue()
        End Function

        Public Shared Function NewEntity(kind As EntityKind, modelHash As Integer, position As Vector3, Optional log As Boolean = True) As EntityState
            Dim e As New EntityState()
            SyncLock Lock
                NextHandle += 1
                e.Handle = NextHandle
                e.Kind = kind
                e.ModelHash = modelHash
                e.Position = position
                Select Case kind
                    ' Each entity kind gets fixed dimensions whatever its model, unlike the game,
                    ' where GET_MODEL_DIMENSIONS differs from model to model.
                    Case EntityKind.Ped : e.Dimensions = New Vector3(0.6F, 0.4F, 1.8F)
                    Case EntityKind.Vehicle : e.Dimensions = New Vector3(2, 4.5F, 1.5F) : e.Health = 1000 : e.MaxHealth = 1000
                    Case Else : e.Dimensions = New Vector3(0.5F, 0.5F, 0.5F) : e.Health = 1000 : e.MaxHealth = 1000
                End Select
                Entities(e.Handle) = e
            End SyncLock
            Model.Remember(modelHash, kind)
            If log Then StandIn.Log("create", kind.ToString().ToLowerInvariant() & " #" & e.Handle & " model " & Model.Describe(modelHash) & " at " & Format(position))
            Return e
        End Function

        Public Shared Function GetState(handle As Integer) As EntityState
            Dim e As EntityState = Nothing
            SyncLock Lock
                Entities.TryGetValue(handle, e)
            End SyncLock
            Return e
        End Function

        Public Shared Sub DeleteEntity(handle As Integer)
            Dim e = GetState(handle)
            If e Is Nothing OrElse e.IsPlayer Then Return
            SyncLock Lock
                Entities.Remove(handle)
                For Each o In Entities.Values
                    If o.AttachedTo = handle Then o.AttachedTo = 0
                    If o.VehicleHandle = handle Then o.VehicleHandle = 0 : o.Seat = -3
                Next
            End SyncLock
            Log("delete", e.Kind.ToString().ToLowerInvariant() & " #" & handle)
        End Sub

        Public Shared Function Format(v As Vector3) As String
            Dim c = System.Globalization.CultureInfo.InvariantCulture
            Return "(" & v.X.ToString("0.##", c) & ", " & v.Y.ToString("0.##", c) & ", " & v.Z.ToString("0.##", c) & ")"
        End Function

        Public Shared Function EntityLabel(handle As Integer) As String
            Dim e = GetState(handle)
            If e Is Nothing Then Return "#" & handle
            Return e.Kind.ToString().ToLowerInvariant() & " #" & handle
        End Function

        Public Shared Function AllStates() As List(Of EntityState)
            SyncLock Lock
                Return New List(Of EntityState)(Entities.Values)
            End SyncLock
        End Function

        ''' <summary>World position of an entity, following its attachment chain.</summary>
        Friend Shared Function WorldPosition(e As EntityState, Optional depth As Integer = 0) As Vector3
            If e.AttachedTo <> 0 AndAlso depth < 8 Then
                Dim p = GetState(e.AttachedTo)
                If p IsNot Nothing Then
                    Return OffsetToWorld(p, BoneOffset(p, e.AttachBone) + e.AttachOffset, depth + 1)
                End If
            End If
            If e.Kind = EntityKind.Ped AndAlso e.VehicleHandle <> 0 Then
                Dim v = GetState(e.VehicleHandle)
                If v IsNot Nothing AndAlso depth < 8 Then Return OffsetToWorld(v, SeatOffset(e.Seat), depth + 1)
            End If
            Return e.Position
        End Function

        Friend Shared Function WorldRotation(e As EntityState, Optional depth As Integer = 0) As Vector3
            If e.AttachedTo <> 0 AndAlso depth < 8 Then
                Dim p = GetState(e.AttachedTo)
                If p IsNot Nothing Then Return WorldRotation(p, depth + 1) + e.AttachRotation
            End If
            If e.Kind = EntityKind.Ped AndAlso e.VehicleHandle <> 0 AndAlso depth < 8 Then
                Dim v = GetState(e.VehicleHandle)
                If v IsNot Nothing Then Return WorldRotation(v, depth + 1)
            End If
            Return e.Rotation
        End Function

        Friend Shared Function OffsetToWorld(e As EntityState, offset As Vector3, Optional depth As Integer = 0) As Vector3
            ' Only the heading (Z) turns the offset, and pitch and roll are ignored, unlike the
            ' game's GET_OFFSET_FROM_ENTITY_IN_WORLD_COORDS, which uses the entity's full
            ' rotation.
            Dim h As Double = WorldRotation(e, depth).Z * System.Math.PI / 180.0
            Dim c As Single = CSng(System.Math.Cos(h)), s As Single = CSng(System.Math.Sin(h))
            Return WorldPosition(e, depth) + New Vector3(offset.X * c - offset.Y * s, offset.X * s + offset.Y * c, offset.Z)
        End Function

        Friend Shared Function WorldToOffset(e As EntityState, world As Vector3) As Vector3
            Dim d As Vector3 = world - WorldPosition(e)
            Dim h As Double = -WorldRotation(e).Z * System.Math.PI / 180.0
            Dim c As Single = CSng(System.Math.Cos(h)), s As Single = CSng(System.Math.Sin(h))
            Return New Vector3(d.X * c - d.Y * s, d.X * s + d.Y * c, d.Z)
        End Function

        ''' <summary>
        ''' These seat offsets are the same for every vehicle model, unlike the game, where seat
        ''' positions depend on the vehicle's model.
        ''' </summary>
        Private Shared Function SeatOffset(seat As Integer) As Vector3
            Select Case seat
                Case -1 : Return New Vector3(-0.5F, 0.2F, 0.3F)
                Case 0 : Return New Vector3(0.5F, 0.2F, 0.3F)
                Case 1 : Return New Vector3(-0.5F, -0.8F, 0.3F)
                Case Else : Return New Vector3(0.5F, -0.8F, 0.3F)
            End Select
        End Function

        ''' <summary>Where a bone sits on its entity (bone index = bone id for peds; 0 and -1 are the root).</summary>
        Friend Shared Function BoneOffset(e As EntityState, boneIndex As Integer) As Vector3
            ' Every bone of a vehicle or prop sits at the entity's root here, unlike the game,
            ' where vehicle and prop bones have their own positions.
            If e.Kind <> EntityKind.Ped Then Return Vector3.Zero
            Select Case boneIndex
                Case 31086, 12844, 39317 : Return New Vector3(0, 0.05F, 0.65F)
                Case 24818, 24817 : Return New Vector3(0, 0, 0.4F)
                Case 24816, 23553, 57597 : Return New Vector3(0, 0, 0.2F)
                Case 11816 : Return New Vector3(0, 0, 0)
                Case 57005, 6286, 28422 : Return New Vector3(0.35F, 0.15F, 0.05F)
                Case 18905, 36029, 60309 : Return New Vector3(-0.35F, 0.15F, 0.05F)
                Case 28252 : Return New Vector3(0.3F, 0.05F, 0.15F)
                Case 61163 : Return New Vector3(-0.3F, 0.05F, 0.15F)
                Case 40269, 10706 : Return New Vector3(0.2F, 0, 0.35F)
                Case 45509, 64729 : Return New Vector3(-0.2F, 0, 0.35F)
                Case 51826 : Return New Vector3(0.12F, 0, -0.2F)
                Case 58271 : Return New Vector3(-0.12F, 0, -0.2F)
                Case 36864 : Return New Vector3(0.12F, 0, -0.55F)
                Case 63931 : Return New Vector3(-0.12F, 0, -0.55F)
                Case 52301, 35502 : Return New Vector3(0.12F, 0.05F, -0.95F)
                Case 14201, 65245 : Return New Vector3(-0.12F, 0.05F, -0.95F)
            End Select
            Return Vector3.Zero
        End Function

        Friend Shared Function GroundOffset(e As EntityState) As Single
            Select Case e.Kind
                Case EntityKind.Ped : Return 1.0F
                Case EntityKind.Vehicle : Return 0.5F
            End Select
            Return 0
        End Function

        ''' <summary>Plain physics: free entities move by their velocity, fall with gravity and stop on the ground.</summary>
        Private Shared Sub StepWorld(dt As Single)
            For Each e In AllStates()
                If e.AttachedTo <> 0 OrElse e.VehicleHandle <> 0 OrElse e.Frozen Then Continue For
                If e.MoveTarget.HasValue AndAlso Not e.Dead AndAlso Not e.IsRagdoll Then
                    Dim d As Vector3 = e.MoveTarget.Value - e.Position
                    d.Z = 0
                    Dim stepLen As Single = e.MoveSpeed * dt
                    If d.Length() <= stepLen Then
                        e.Position = New Vector3(e.MoveTarget.Value.X, e.MoveTarget.Value.Y, e.Position.Z)
                        e.MoveTarget = Nothing
                    Else
                        e.Position = e.Position + Vector3.Normalize(d) * stepLen
                        e.Rotation = New Vector3(e.Rotation.X, e.Rotation.Y, d.ToHeading())
                    End If
                End If
                Dim floor As Single = GroundZ + GroundOffset(e)
                If e.Gravity AndAlso e.Position.Z > floor + 0.001F Then e.Velocity = e.Velocity + New Vector3(0, 0, -9.81F * dt)
                If e.Velocity = Vector3.Zero Then Continue For
                e.Position = e.Position + e.Velocity * dt
                If e.Position.Z <= floor AndAlso e.Velocity.Z <= 0 Then
                    e.HasCollided = e.Velocity.Z < -1
                    e.Position = New Vector3(e.Position.X, e.Position.Y, floor)
                    e.Velocity = New Vector3(e.Velocity.X * 0.8F, e.Velocity.Y * 0.8F, 0)
                    If e.Velocity.Length() < 0.05F Then e.Velocity = Vector3.Zero
                End If
            Next
        End Sub

        Public Shared Sub Attach(handle As Integer, target As Integer, boneIndex As Integer, offset As Vector3, rotation As Vector3)
            Dim e = GetState(handle)
            If e Is Nothing OrElse GetState(target) Is Nothing OrElse target = handle Then Return
            e.AttachedTo = target
            e.AttachBone = boneIndex
            e.AttachOffset = offset
            e.AttachRotation = rotation
            e.Velocity = Vector3.Zero
            Log("attach", EntityLabel(handle) & " to " & EntityLabel(target) & " bone " & boneIndex & " offset " & Format(offset) & " rotation " & Format(rotation))
        End Sub

        Public Shared Sub Detach(handle As Integer)
            Dim e = GetState(handle)
            If e Is Nothing OrElse e.AttachedTo = 0 Then Return
            e.Position = WorldPosition(e)
            e.Rotation = WorldRotation(e)
            Log("detach", EntityLabel(handle) & " from " & EntityLabel(e.AttachedTo))
            e.AttachedTo = 0
        End Sub

        Public Shared Sub PlayAnim(e As EntityState, dict As String, name As String, duration As Integer, flags As Integer, Optional blendIn As Single = 0)
            If e Is Nothing Then Return
            If (flags And 32) <> 0 AndAlso e.Kind = EntityKind.Ped Then e.Upper = If(e.Upper, New EntityState With {.Kind = e.Kind, .Handle = e.Handle}) : e = e.Upper
            If blendIn > 0 AndAlso IsPlayingAnim(e, e.AnimDict, e.AnimName) AndAlso Not IsPlayingAnim(e, dict, name) Then e.Fading = New EntityState With {.Kind = e.Kind, .Handle = e.Handle, .AnimDict = e.AnimDict, .AnimName = e.AnimName, .AnimStart = e.AnimStart, .AnimDuration = e.AnimDuration, .AnimFlags = e.AnimFlags, .AnimSpeed = e.AnimSpeed, .AnimPhase = e.AnimPhase, .FadeUntil = GameTime + CInt(1000 / blendIn)}
            e.AnimDict = dict
            e.AnimName = name
            e.AnimStart = GameTime
            e.AnimDuration = duration
            e.AnimFlags = flags
            e.AnimSpeed = 1
            e.AnimPhase = 0
            e.Task = "PlayAnimation " & dict & " " & name
            e.MoveTarget = Nothing
            Log("anim", EntityLabel(e.Handle) & " " & dict & " " & name & " duration " & duration & " flags " & flags)
        End Sub

        ''' <summary>Which of the ped's anims plays dict/name: the secondary one, the main one, then either one blending out; else the main one.</summary>
        Public Shared Function AnimOf(e As EntityState, dict As String, name As String) As EntityState
            If e Is Nothing Then Return Nothing
            For Each s As EntityState In {e.Upper, e, If(e.Upper Is Nothing, Nothing, e.Upper.Fading), e.Fading}
                If IsPlayingAnim(s, dict, name) Then Return s
            Next
            Return e
        End Function

        Public Shared Sub StopAnim(e As EntityState)
            If e Is Nothing OrElse e.AnimName Is Nothing Then Return
            Note("anim stop #" & e.Handle & " " & e.AnimDict & " " & e.AnimName)
            e.AnimDict = Nothing
            e.AnimName = Nothing
        End Sub

        ''' <summary>How far (0..1) the entity's animation has run; loops wrap, others stop at 1.</summary>
        Public Shared Function AnimPhase(e As EntityState) As Single
            If e Is Nothing OrElse e.AnimName Is Nothing Then Return 0
            Dim length As Integer = If(e.AnimDuration > 0, e.AnimDuration, AnimLength)
            Dim p As Single = e.AnimPhase + (GameTime - e.AnimStart) * e.AnimSpeed / length
            If (e.AnimFlags And 1) <> 0 Then Return p - CSng(System.Math.Floor(p))
            Return System.Math.Min(p, 1.0F)
        End Function

        Public Shared Sub SetAnimPhase(e As EntityState, phase As Single)
            If e Is Nothing OrElse e.AnimName Is Nothing Then Return
            e.AnimPhase = phase
            e.AnimStart = GameTime
        End Sub

        Public Shared Sub SetAnimSpeed(e As EntityState, speed As Single)
            If e Is Nothing OrElse e.AnimName Is Nothing Then Return
            e.AnimPhase = AnimPhase(e)
            e.AnimStart = GameTime
            e.AnimSpeed = speed
        End Sub

        ''' <summary>True while the animation plays: looped (flag 1) or held at the end (flag 2) ones never stop.</summary>
        Public Shared Function IsPlayingAnim(e As EntityState, dict As String, name As String) As Boolean
            If e Is Nothing OrElse e.AnimName Is Nothing OrElse (e.FadeUntil <> 0 AndAlso GameTime >= e.FadeUntil) Then Return False
            If Not String.Equals(e.AnimDict, dict, StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(e.AnimName, name, StringComparison.OrdinalIgnoreCase) Then Return False
            If (e.AnimFlags And 3) <> 0 Then Return True
            If e.AnimDuration < 0 AndAlso e.AnimSpeed = 0 Then Return True
            Return AnimPhase(e) < 1.0F
        End Function

        Public Shared Sub Ragdoll(e As EntityState, time As Integer, type As Integer)
            If e Is Nothing OrElse e.Kind <> EntityKind.Ped OrElse Not e.CanRagdoll Then Return
            Dim t As Integer = If(time < 0, 60000, System.Math.Max(time, 500))
            e.RagdollUntil = GameTime + t
            e.GettingUpUntil = e.RagdollUntil + 1000
            e.AnimName = Nothing : e.AnimDict = Nothing : e.Upper = Nothing : e.Fading = Nothing
            Log("ragdoll", EntityLabel(e.Handle) & " " & time & " type " & type)
        End Sub

        Public Shared Sub Revive(e As EntityState)
            If e Is Nothing Then Return
            e.Dead = False
            e.Health = e.MaxHealth
            e.RagdollUntil = Integer.MinValue
            Log("revive", EntityLabel(e.Handle))
        End Sub

        Friend Shared Sub SetMove(e As EntityState, target As Vector3?, speed As Single)
            e.MoveTarget = target
            e.MoveSpeed = speed
        End Sub

        ''' <summary>SET_PLAYER_MODEL: the player gets a new ped of the model where the old one stood.</summary>
        Public Shared Sub ChangePlayerModel(modelHash As Integer)
            Dim old = GetState(PlayerPedHandle)
            Dim p = NewEntity(EntityKind.Ped, modelHash, If(old Is Nothing, New Vector3(0, 0, 1), old.Position), False)
            p.IsPlayer = True
            If old IsNot Nothing Then
                p.Rotation = old.Rotation
                old.IsPlayer = False
                SyncLock Lock
                    Entities.Remove(old.Handle)
                End SyncLock
            End If
            PlayerPedHandle = p.Handle
            Log("model", "player now #" & p.Handle & " model " & Model.Describe(modelHash))
        End Sub

        Friend Shared Function BoneIndexByName(e As EntityState, name As String) As Integer
            If e Is Nothing OrElse String.IsNullOrEmpty(name) Then Return -1
            If e.Kind = EntityKind.Ped Then
                Dim b As Bone
                If [Enum].TryParse(name, True, b) Then Return CInt(b)
                Return -1
            End If
            ' For a non-ped, any non-empty name yields an index made from the name's hash, so it
            ' is never -1, unlike the game, where a bone name the model lacks gives -1.
            Return (Model.HashOf(name) And &H7FFF) + 1
        End Function

        Friend Shared Function Touching(a As EntityState, b As EntityState) As Boolean
            If a.Handle = b.Handle Then Return False
            If a.AttachedTo = b.Handle OrElse b.AttachedTo = a.Handle Then Return True
            Dim pa = WorldPosition(a), pb = WorldPosition(b)
            Dim h = (a.Dimensions + b.Dimensions) * 0.5F
            ' Contact is tested with axis-aligned boxes that ignore heading and model shape,
            ' unlike the game, which tests the entities' collision shapes.
            Return System.Math.Abs(pa.X - pb.X) <= h.X AndAlso System.Math.Abs(pa.Y - pb.Y) <= h.Y AndAlso System.Math.Abs(pa.Z - pb.Z) <= h.Z
        End Function

        ''' <summary>Slab test of the ray source + t * dir (0 &lt;= t &lt;= 1) against a box.</summary>
        Friend Shared Function RayBox(source As Vector3, dir As Vector3, min As Vector3, max As Vector3, ByRef t As Single, ByRef normal As Vector3) As Boolean
            Dim tmin As Single = 0, tmax As Single = 1
            Dim n As Vector3 = Vector3.Zero
            For axis As Integer = 0 To 2
                Dim o As Single = source(axis), d As Single = dir(axis)
                If System.Math.Abs(d) < 0.000001F Then
                    If o < min(axis) OrElse o > max(axis) Then Return False
                Else
                    Dim t1 As Single = (min(axis) - o) / d, t2 As Single = (max(axis) - o) / d
                    Dim sign As Single = -1
                    If t1 > t2 Then
                        Dim tt = t1 : t1 = t2 : t2 = tt
                        sign = 1
                    End If
                    If t1 > tmin Then
                        tmin = t1
                        n = Vector3.Zero
                        n(axis) = sign
                    End If
                    If t2 < tmax Then tmax = t2
                    If tmin > tmax Then Return False
                End If
            Next
            t = tmin
            normal = If(n = Vector3.Zero, -Vector3.Normalize(dir), n)
            Return True
        End Function
    End Class
End Namespace
