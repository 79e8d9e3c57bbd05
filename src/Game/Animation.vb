Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    ''' <summary>
    ''' The mod's helper library: animation, ragdoll, particle and sound helpers and shared settings.
    ''' </summary>
    Public Module Animation
        ''' <summary>
        ''' The ini that IniFile opens when it is given no path; empty falls back to a file named
        ''' after the product.
        ''' </summary>
        Public IniPath As String = ""

        ''' <summary>
        ''' The hidden, frozen prop at the world origin that world-position effects are started on
        ''' (their position is turned into an offset from it) and that peds are pinned to. ObjectHandle
        ''' creates it and keeps it alive.
        ''' </summary>
        Public EffectAnchor As Entity

        ''' <summary>The model of the helper props the mod spawns (anchor, hidden effect emitters).</summary>
        Public PropModel As String = "prop_golf_ball"

        ''' <summary>Two values the script hands the library every tick from the active character's context.</summary>
        Public PrimaryChance As Double
        Public SecondaryChance As Double

        ''' <summary>The language that menu texts are translated to.</summary>
        Public Language As New LanguageTable()

        Private ReadOnly Rng As New Random()

        ''' <summary>The game's clock as a DateTime; the library's timers run on it, so they stand still while the game does.</summary>
        Friend ReadOnly Property GameNow As DateTime
            Get
                Return DateTime.MinValue.AddMilliseconds(GTA.Game.GameTime)
            End Get
        End Property

#Region "Enums"
        ''' <summary>The flags of the game's TASK_PLAY_ANIM.</summary>
        <Flags>
        Public Enum animFlags
            normal = 0
            [repeat] = 1
            AF_LOOPING = 1
            holdLastFrame = 2
            unk2_air = 2
            unk2_missloop = 2
            AF_NOT_INTERRUPTABLE = 8
            unk10_stopLastFrame = 10
            upperBody = 16
            UpperBodyOnly = 16
            AF_UPPERBODY = 16
            LoopedUpperBody = 17
            secondary = 32
            allowPlayerControl = 32
            AllowRotation = 32
            AF_SECONDARY = 32
            upperBody_allowRotation = 48
        End Enum

        ''' <summary>The game's control ids (INPUT_*).</summary>
        Public Enum controls
            None = -1
            INPUT_CHARACTER_WHEEL = 19
            INPUT_SPRINT = 21
            INPUT_JUMP = 22
            INPUT_ENTER = 23
            INPUT_AIM = 25
            INPUT_MOVE_UP_ONLY = 32
            INPUT_MOVE_DOWN_ONLY = 33
            INPUT_SELECT_WEAPON = 37
            INPUT_PICKUP = 38
            INPUT_COVER = 44
            INPUT_RELOAD = 45
            INPUT_TALK = 46
            INPUT_CONTEXT = 51
            INPUT_VEH_EXIT = 75
            INPUT_VEH_CIN_CAM = 80
            INPUT_VEH_NEXT_RADIO = 81
            INPUT_VEH_PREV_RADIO = 82
            INPUT_VEH_RADIO_WHEEL = 85
            INPUT_MELEE_ATTACK_LIGHT = 140
            INPUT_PARACHUTE_DEPLOY = 144
            INPUT_PARACHUTE_DETACH = 145
            INPUT_SELECT_WEAPON_UNARMED = 157
            INPUT_SELECT_WEAPON_MELEE = 158
            INPUT_SELECT_WEAPON_HANDGUN = 159
            INPUT_SELECT_WEAPON_SHOTGUN = 160
            INPUT_SELECT_WEAPON_SMG = 161
            INPUT_SELECT_WEAPON_AUTO_RIFLE = 162
            INPUT_SELECT_WEAPON_SNIPER = 163
            INPUT_SELECT_WEAPON_HEAVY = 164
            INPUT_SELECT_WEAPON_SPECIAL = 165
            INPUT_CELLPHONE_UP = 172
            INPUT_CELLPHONE_DOWN = 173
            INPUT_CELLPHONE_LEFT = 174
            INPUT_CELLPHONE_RIGHT = 175
            INPUT_FRONTEND_DOWN = 187
            INPUT_FRONTEND_UP = 188
            INPUT_FRONTEND_LEFT = 189
            INPUT_FRONTEND_RIGHT = 190
            INPUT_FRONTEND_PAUSE = 199
            INPUT_INTERACTION_MENU = 244
        End Enum

        ''' <summary>The pad controls a hotkey can be bound to (control ids as in controls).</summary>
        Public Enum controllerControls
            None = -1
        End Enum

        ''' <summary>The ragdoll types of the game's SET_PED_TO_RAGDOLL; a negative value keeps the default (0).</summary>
        Public Enum TRagdollType
            Unchanged = -1
            keepCurrent = -1
            Unspecified = -1
            undefined = -1
            [Default] = -1
            Auto = -1
            death = 0
            rigid = 1
            try_toStand = 2
            arms_windMill = 3
        End Enum

        ''' <summary>The game's decal type ids (ADD_DECAL).</summary>
        Public Enum TDecalTypes
            splatters_blood = 1010
            splatters_blood_mist = 1017
            splatters_blood2 = 1110
            burn4 = 4424
            bang_concrete_bang = 5000
            bang_concrete_bang2 = 5001
            bang_glass = 5031
            bang_glass2 = 5032
            porousPool_blood = 9006
        End Enum

        ''' <summary>The game's explosion type ids (ADD_EXPLOSION).</summary>
        Public Enum TExplosionType
            Bike = 10
            Bullet = 18
            Train = 26
            Tanker = 31
        End Enum

        ''' <summary>The game's pain sound ids (PLAY_PAIN).</summary>
        Public Enum TPainType
            pain_long = 6
        End Enum

        ''' <summary>The game's ped component ids (SET_PED_COMPONENT_VARIATION).</summary>
        Public Enum pedDrawableID
            head = 0
            beard = 1
            hair = 2
            torso = 3
            legs = 4
            hands = 5
            feet = 6
            teeth = 7
            accessories = 8
            task = 9
            decals = 10
            jbib = 11
        End Enum

        ''' <summary>The node types of the game's GET_CLOSEST_VEHICLE_NODE.</summary>
        Public Enum streetType
            mainRoad = 0
            [any] = 1
        End Enum
#End Region

#Region "Enum helpers"
        ''' <summary>All values of the enum T.</summary>
        Public Function drs(Of T)() As List(Of T)
            Dim result As New List(Of T)
            For Each value As T In [Enum].GetValues(GetType(T))
                result.Add(value)
            Next
            Return result
        End Function

        ''' <summary>The display text of an enum value; readable replaces the underscores by spaces.</summary>
        Public Function drt(Of T)(value As T, readable As Boolean) As String
            Dim text As String = [Enum].GetName(GetType(T), value)
            If text Is Nothing Then text = value.ToString()
            If readable Then text = text.Replace("_"c, " "c)
            Return text
        End Function
#End Region

#Region "Controls and texts"
        ''' <summary>True on the frame the control is pressed; evenIfDisabled also counts a disabled control.</summary>
        Public Function IsControlJustPressed(control As controls, evenIfDisabled As Boolean) As Boolean
            If control = controls.None Then Return False
            If [Function].Call(Of Boolean)(Hash.IS_CONTROL_JUST_PRESSED, 0, CInt(control)) Then Return True
            Return evenIfDisabled AndAlso [Function].Call(Of Boolean)(Hash.IS_DISABLED_CONTROL_JUST_PRESSED, 0, CInt(control))
        End Function

        ''' <summary>True while the control is held.</summary>
        Public Function IsControlPressed(control As controls) As Boolean
            If control = controls.None Then Return False
            Return [Function].Call(Of Boolean)(Hash.IS_CONTROL_PRESSED, 0, CInt(control)) OrElse [Function].Call(Of Boolean)(Hash.IS_DISABLED_CONTROL_PRESSED, 0, CInt(control))
        End Function

        ''' <summary>Enables or disables the control for this frame.</summary>
        Public Sub SetControlEnabled(control As controls, enabled As Boolean)
            If control = controls.None Then Return
            If enabled Then
                [Function].Call(Hash.ENABLE_CONTROL_ACTION, 0, CInt(control), True)
            Else
                [Function].Call(Hash.DISABLE_CONTROL_ACTION, 0, CInt(control), True)
            End If
        End Sub

        ''' <summary>The text in the given language (the text itself when the language has no entry).</summary>
        Public Function Translate(language As LanguageTable, text As String) As String
            If language Is Nothing Then Return text
            Return language.Translate(text)
        End Function
#End Region

#Region "Animation helpers"
        ''' <summary>Requests an anim dictionary and waits up to a second for it.</summary>
        Public Function LoadAnimDict(dict As String) As Boolean
            If [Function].Call(Of Boolean)(Hash.HAS_ANIM_DICT_LOADED, dict) Then Return True
            [Function].Call(Hash.REQUEST_ANIM_DICT, dict)
            Dim until As DateTime = DateTime.Now.AddMilliseconds(1000)
            While Not [Function].Call(Of Boolean)(Hash.HAS_ANIM_DICT_LOADED, dict)
                If DateTime.Now > until Then Return False
                Script.Yield()
            End While
            Return True
        End Function

        ''' <summary>
        ''' Plays dict/clip on the ped (TASK_PLAY_ANIM). onlyIfIdle skips the start while the clip is
        ''' already playing; speed is set on the clip after the start; startPhase is where it begins
        ''' (0..1); loadDict requests the dictionary first; facialClip, when given, plays from the
        ''' same dictionary; lockPosition locks the ped on all axes.
        ''' </summary>
        Public Sub PlayAnim(ped As Ped, dict As String, clip As String, blendIn As Double, flags As animFlags, onlyIfIdle As Boolean, speed As Double, startPhase As Double, loadDict As Boolean, facialClip As String, blendOut As Double, duration As Integer, lockPosition As Boolean)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            If onlyIfIdle AndAlso [Function].Call(Of Boolean)(Hash.IS_ENTITY_PLAYING_ANIM, ped, dict, clip, 3) Then Return
            If loadDict AndAlso Not LoadAnimDict(dict) Then Return
            [Function].Call(Hash.TASK_PLAY_ANIM, ped, dict, clip, CSng(blendIn), CSng(blendOut), duration, CInt(flags), CSng(startPhase), lockPosition, lockPosition, lockPosition)
            If speed <> 1.0 Then [Function].Call(Hash.SET_ENTITY_ANIM_SPEED, ped, dict, clip, CSng(speed))
            If Not String.IsNullOrEmpty(facialClip) Then [Function].Call(Hash.PLAY_FACIAL_ANIM, ped, facialClip, dict)
        End Sub

        ''' <summary>Stops dict/clip on the ped with the given blend-out speed (STOP_ANIM_TASK).</summary>
        Public Sub StopAnim(ped As Ped, dict As String, clip As String, blendOut As Double)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            [Function].Call(Hash.STOP_ANIM_TASK, ped, dict, clip, CSng(blendOut))
        End Sub

        ''' <summary>True while the entity plays dict/clip and has not passed phase (1.0: just playing).</summary>
        Public Function IsPlayingAnim(entity As Entity, dict As String, clip As String, phase As Double) As Boolean
            If entity Is Nothing OrElse Not entity.Exists() Then Return False
            If Not [Function].Call(Of Boolean)(Hash.IS_ENTITY_PLAYING_ANIM, entity, dict, clip, 3) Then Return False
            Return phase >= 1.0 OrElse GetAnimTime(entity, dict, clip) < phase
        End Function

        ''' <summary>True while the entity plays dict/clip and is still past phase (for clips played backwards).</summary>
        Public Function IsPlayingAnimAfter(entity As Entity, dict As String, clip As String, phase As Double) As Boolean
            If entity Is Nothing OrElse Not entity.Exists() Then Return False
            If Not [Function].Call(Of Boolean)(Hash.IS_ENTITY_PLAYING_ANIM, entity, dict, clip, 3) Then Return False
            Return phase <= 0.0 OrElse GetAnimTime(entity, dict, clip) > phase
        End Function

        ''' <summary>The phase (0..1) the entity's dict/clip is at (GET_ENTITY_ANIM_CURRENT_TIME).</summary>
        Public Function GetAnimTime(entity As Entity, dict As String, clip As String) As Double
            If entity Is Nothing OrElse Not entity.Exists() Then Return 0.0
            Return [Function].Call(Of Single)(Hash.GET_ENTITY_ANIM_CURRENT_TIME, entity, dict, clip)
        End Function

        ''' <summary>Moves the entity's dict/clip to phase (SET_ENTITY_ANIM_CURRENT_TIME).</summary>
        Public Sub SetAnimTime(entity As Entity, dict As String, clip As String, phase As Double)
            If entity Is Nothing OrElse Not entity.Exists() Then Return
            [Function].Call(Hash.SET_ENTITY_ANIM_CURRENT_TIME, entity, dict, clip, CSng(phase))
        End Sub

        ''' <summary>Sets the playback speed of the entity's dict/clip (SET_ENTITY_ANIM_SPEED).</summary>
        Public Sub SetAnimSpeed(entity As Entity, dict As String, clip As String, speed As Double)
            If entity Is Nothing OrElse Not entity.Exists() Then Return
            [Function].Call(Hash.SET_ENTITY_ANIM_SPEED, entity, dict, clip, CSng(speed))
        End Sub
#End Region

#Region "Ragdoll and pain"
        ''' <summary>
        ''' Puts the ped into ragdoll for minTime..maxTime ms (SET_PED_TO_RAGDOLL); a negative type
        ''' (any of the "keep" members, or the -666 the callers pass) uses the normal type 0.
        ''' </summary>
        Public Sub Ragdoll(ped As Ped, minTime As Integer, maxTime As Integer, type As TRagdollType, p4 As Boolean, p5 As Boolean, p6 As Boolean)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            Dim kind As Integer = CInt(type)
            If kind < 0 Then kind = 0
            [Function].Call(Hash.SET_PED_TO_RAGDOLL, ped, minTime, maxTime, kind, p4, p5, p6)
        End Sub

        ''' <summary>Plays a pain sound of the ped (PLAY_PAIN).</summary>
        Public Sub PlayPain(ped As Ped, pain As TPainType)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            [Function].Call(Hash.PLAY_PAIN, ped, CInt(pain), 0, 0)
        End Sub
#End Region

#Region "Particle effects"
        ''' <summary>Requests a particle asset; True once it is loaded.</summary>
        Public Function LoadEffectAsset(asset As String) As Boolean
            If Not EffectAssets.Contains(asset) Then EffectAssets.Add(asset)
            If [Function].Call(Of Boolean)(Hash.HAS_NAMED_PTFX_ASSET_LOADED, asset) Then Return True
            [Function].Call(Hash.REQUEST_NAMED_PTFX_ASSET, asset)
            Return [Function].Call(Of Boolean)(Hash.HAS_NAMED_PTFX_ASSET_LOADED, asset)
        End Function

        ''' <summary>A world position as the offset from EffectAnchor that the effect helpers take.</summary>
        Public Function ToEffectOffset(position As Vector3) As Vector3
            If EffectAnchor Is Nothing OrElse Not EffectAnchor.Exists() Then Return position
            Return EffectAnchor.GetOffsetFromWorldCoords(position)
        End Function

        ''' <summary>The point on the ground below position (Z is 0 where no ground is found).</summary>
        Public Function GroundPosition(position As Vector3) As Vector3
            Dim z As New OutputArgument()
            If [Function].Call(Of Boolean)(Hash.GET_GROUND_Z_FOR_3D_COORD, position.X, position.Y, position.Z, z, False) Then
                Return New Vector3(position.X, position.Y, z.GetResult(Of Single)())
            End If
            Return New Vector3(position.X, position.Y, 0.0F)
        End Function

        ''' <summary>
        ''' A one-shot effect on the entity at offset (START_PARTICLE_FX_NON_LOOPED_ON_ENTITY), or at the
        ''' world position offset when the entity is missing. alpha is the effect's opacity.
        ''' </summary>
        Public Sub StartEffect(entity As Entity, effect As String, asset As String, offset As Vector3, rotation As Vector3, scale As Double, alpha As Double)
            If Not LoadEffectAsset(asset) Then Return
            [Function].Call(Hash._SET_PTFX_ASSET_NEXT_CALL, asset)
            [Function].Call(Hash.SET_PARTICLE_FX_NON_LOOPED_ALPHA, CSng(alpha))
            If entity IsNot Nothing AndAlso entity.Exists() Then
                [Function].Call(Hash.START_PARTICLE_FX_NON_LOOPED_ON_ENTITY, effect, entity, offset.X, offset.Y, offset.Z, rotation.X, rotation.Y, rotation.Z, CSng(scale), False, False, False)
            Else
                [Function].Call(Hash.START_PARTICLE_FX_NON_LOOPED_AT_COORD, effect, offset.X, offset.Y, offset.Z, rotation.X, rotation.Y, rotation.Z, CSng(scale), False, False, False)
            End If
        End Sub

        ''' <summary>A one-shot effect on a bone of the ped (START_PARTICLE_FX_NON_LOOPED_ON_PED_BONE).</summary>
        Public Sub StartEffectOnBone(entity As Entity, boneId As Integer, effect As String, asset As String, offset As Vector3, rotation As Vector3, scale As Double, alpha As Double)
            If entity Is Nothing OrElse Not entity.Exists() Then Return
            If Not LoadEffectAsset(asset) Then Return
            [Function].Call(Hash._SET_PTFX_ASSET_NEXT_CALL, asset)
            [Function].Call(Hash.SET_PARTICLE_FX_NON_LOOPED_ALPHA, CSng(alpha))
            [Function].Call(Hash.START_PARTICLE_FX_NON_LOOPED_ON_PED_BONE, effect, entity, offset.X, offset.Y, offset.Z, rotation.X, rotation.Y, rotation.Z, boneId, CSng(scale), False, False, False)
        End Sub

        ''' <summary>
        ''' A looped effect on the entity at offset (or at the world position offset when the entity is
        ''' missing); returns its handle. When duration is not negative the effect stops after that
        ''' many ms; see StopEffectLater for owner, startAlpha, endAlpha and stopWithOwner.
        ''' </summary>
        Public Function StartLoopedEffect(entity As Entity, effect As String, asset As String, offset As Vector3, rotation As Vector3, scale As Double, alpha As Double, mirror As Boolean, duration As Integer, owner As Entity, startAlpha As Double, endAlpha As Double, stopWithOwner As Boolean) As Integer
            _lastEffectHandle = -1
            If Not LoadEffectAsset(asset) Then Return -1
            [Function].Call(Hash._SET_PTFX_ASSET_NEXT_CALL, asset)
            Dim handle As Integer
            If entity IsNot Nothing AndAlso entity.Exists() Then
                handle = [Function].Call(Of Integer)(Hash.START_PARTICLE_FX_LOOPED_ON_ENTITY, effect, entity, offset.X, offset.Y, offset.Z, rotation.X, rotation.Y, rotation.Z, CSng(scale), mirror, False, False)
            Else
                handle = [Function].Call(Of Integer)(Hash.START_PARTICLE_FX_LOOPED_AT_COORD, effect, offset.X, offset.Y, offset.Z, rotation.X, rotation.Y, rotation.Z, CSng(scale), mirror, False, False, False)
            End If
            If handle = 0 Then handle = -1
            _lastEffectHandle = handle
            If handle = -1 Then Return -1
            [Function].Call(Hash.SET_PARTICLE_FX_LOOPED_ALPHA, handle, CSng(alpha))
            If duration >= 0 OrElse (stopWithOwner AndAlso owner IsNot Nothing) Then
                StopEffectLater(handle, owner, duration, startAlpha, endAlpha, stopWithOwner)
            End If
            Return handle
        End Function

        ''' <summary>A looped effect on a bone of the ped (START_PARTICLE_FX_LOOPED_ON_PED_BONE); returns its handle.</summary>
        Public Function StartLoopedEffectOnBone(entity As Entity, boneId As Integer, effect As String, asset As String, offset As Vector3, rotation As Vector3, scale As Double, alpha As Double, duration As Integer, owner As Entity, startAlpha As Double, endAlpha As Double, stopWithOwner As Boolean) As Integer
            _lastEffectHandle = -1
            If entity Is Nothing OrElse Not entity.Exists() Then Return -1
            If Not LoadEffectAsset(asset) Then Return -1
            [Function].Call(Hash._SET_PTFX_ASSET_NEXT_CALL, asset)
            Dim handle As Integer = [Function].Call(Of Integer)(Hash.START_PARTICLE_FX_LOOPED_ON_PED_BONE, effect, entity, offset.X, offset.Y, offset.Z, rotation.X, rotation.Y, rotation.Z, boneId, CSng(scale), False, False, False)
            If handle = 0 Then handle = -1
            _lastEffectHandle = handle
            If handle = -1 Then Return -1
            [Function].Call(Hash.SET_PARTICLE_FX_LOOPED_ALPHA, handle, CSng(alpha))
            If duration >= 0 OrElse (stopWithOwner AndAlso owner IsNot Nothing) Then
                StopEffectLater(handle, owner, duration, startAlpha, endAlpha, stopWithOwner)
            End If
            Return handle
        End Function

        Private _lastEffectHandle As Integer = -1

        ''' <summary>The handle the latest looped-effect start returned (-1 when it failed).</summary>
        Public Function LastEffectHandle() As Integer
            Return _lastEffectHandle
        End Function

        ''' <summary>Moves a looped effect to a new offset and rotation (SET_PARTICLE_FX_LOOPED_OFFSETS).</summary>
        Public Sub SetEffectOffset(handle As Integer, offset As Vector3, rotation As Vector3)
            If handle = -1 Then Return
            [Function].Call(Hash.SET_PARTICLE_FX_LOOPED_OFFSETS, handle, offset.X, offset.Y, offset.Z, rotation.X, rotation.Y, rotation.Z)
        End Sub

        ''' <summary>Colours a looped effect (SET_PARTICLE_FX_LOOPED_COLOUR, 0..255 per channel).</summary>
        Public Sub SetEffectColour(handle As Integer, r As Double, g As Double, b As Double)
            If handle = -1 Then Return
            [Function].Call(Hash.SET_PARTICLE_FX_LOOPED_COLOUR, handle, CSng(r / 255.0), CSng(g / 255.0), CSng(b / 255.0), False)
        End Sub

        ''' <summary>Removes a looped effect now (REMOVE_PARTICLE_FX).</summary>
        Public Sub RemoveEffect(handle As Integer, Optional p1 As Boolean = False)
            If handle = -1 Then Return
            [Function].Call(Hash.REMOVE_PARTICLE_FX, handle, p1)
        End Sub

        ''' <summary>Scales a looped effect (SET_PARTICLE_FX_LOOPED_SCALE).</summary>
        Public Sub SetEffectScale(handle As Integer, scale As Double)
            If handle = -1 Then Return
            [Function].Call(Hash.SET_PARTICLE_FX_LOOPED_SCALE, handle, CSng(scale))
        End Sub

        ''' <summary>
        ''' Removes the looped effect once duration ms have passed (never when duration is negative),
        ''' or as soon as owner (when one is given) is gone or dead when stopWithOwner is set. On the way its alpha goes
        ''' from startAlpha to endAlpha (a negative end keeps the alpha; a negative start starts at 1).
        ''' </summary>
        Public Sub StopEffectLater(handle As Integer, owner As Entity, duration As Integer, startAlpha As Double, endAlpha As Double, stopWithOwner As Boolean)
            If handle = -1 Then Return
            TimedEffects.Add(New TimedEffect With {.Handle = handle, .Owner = owner, .Duration = duration, .StartAlpha = startAlpha, .EndAlpha = endAlpha, .StopWithOwner = stopWithOwner, .StartedAt = GameNow})
        End Sub

        Private Class TimedEffect
            Public Handle As Integer
            Public Owner As Entity
            Public Duration As Integer
            Public StartAlpha As Double
            Public EndAlpha As Double
            Public StopWithOwner As Boolean
            Public StartedAt As DateTime
        End Class

        Private ReadOnly TimedEffects As New List(Of TimedEffect)

        Private Sub UpdateTimedEffects()
            For i As Integer = TimedEffects.Count - 1 To 0 Step -1
                Dim job As TimedEffect = TimedEffects(i)
                Dim elapsed As Double = GameNow.Subtract(job.StartedAt).TotalMilliseconds
                Dim ownerGone As Boolean = job.StopWithOwner AndAlso job.Owner IsNot Nothing AndAlso (Not job.Owner.Exists() OrElse job.Owner.IsDead)
                Dim expired As Boolean = job.Duration >= 0 AndAlso elapsed >= job.Duration
                If ownerGone OrElse expired OrElse Not [Function].Call(Of Boolean)(Hash.DOES_PARTICLE_FX_LOOPED_EXIST, job.Handle) Then
                    RemoveEffect(job.Handle)
                    TimedEffects.RemoveAt(i)
                ElseIf job.Duration > 0 AndAlso job.EndAlpha >= 0 Then
                    Dim start As Double = If(job.StartAlpha < 0, 1.0, job.StartAlpha)
                    Dim alpha As Double = start + (job.EndAlpha - start) * (elapsed / job.Duration)
                    [Function].Call(Hash.SET_PARTICLE_FX_LOOPED_ALPHA, job.Handle, CSng(alpha))
                End If
            Next
        End Sub
#End Region

#Region "Explosions and decals"
        ''' <summary>An explosion at position (ADD_OWNED_EXPLOSION when an owner ped is given, else ADD_EXPLOSION).</summary>
        Public Sub AddExplosion(position As Vector3, type As TExplosionType, damageScale As Double, cameraShake As Double, audible As Boolean, invisible As Boolean, owner As Entity)
            If owner IsNot Nothing AndAlso owner.Exists() AndAlso TypeOf owner Is Ped Then
                [Function].Call(Hash.ADD_OWNED_EXPLOSION, owner, position.X, position.Y, position.Z, CInt(type), CSng(damageScale), audible, invisible, CSng(cameraShake))
            Else
                [Function].Call(Hash.ADD_EXPLOSION, position.X, position.Y, position.Z, CInt(type), CSng(damageScale), audible, invisible, CSng(cameraShake), damageScale <= 0)
            End If
        End Sub

        ''' <summary>A decal lying on the ground at position (ADD_DECAL); r, g, b and alpha are 0..1, timeout in seconds.</summary>
        Public Sub AddDecal(position As Vector3, type As TDecalTypes, width As Double, height As Double, timeout As Double, alpha As Double, r As Double, g As Double, b As Double)
            [Function].Call(Hash.ADD_DECAL, CInt(type), position.X, position.Y, position.Z, 0.0F, 0.0F, -1.0F, 0.0F, 1.0F, 0.0F, CSng(width), CSng(height), CSng(r), CSng(g), CSng(b), CSng(alpha), CSng(timeout), False, False, False)
        End Sub
#End Region

#Region "Sounds"
        ''' <summary>Plays a game sound from the entity (PLAY_SOUND_FROM_ENTITY); soundId -1 lets the game pick one.</summary>
        Public Sub PlaySoundFromEntity(soundId As Integer, sound As String, entity As Entity, soundSet As String)
            If entity Is Nothing OrElse Not entity.Exists() Then Return
            [Function].Call(Hash.PLAY_SOUND_FROM_ENTITY, soundId, sound, entity, soundSet, False, 0)
        End Sub

        ''' <summary>Plays a sound file that follows the entity; see br.</summary>
        Public Function PlaySoundFile(path As String, entity As Entity, [loop] As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double) As br
            Return New br(path, entity, Vector3.Zero, [loop], volume, range, ignoreDistance, fadeIn, duration)
        End Function

        ''' <summary>Plays a sound file at a world position; see br.</summary>
        Public Function PlaySoundFile(path As String, position As Vector3, [loop] As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double) As br
            Return New br(path, Nothing, position, [loop], volume, range, ignoreDistance, fadeIn, duration)
        End Function

        ''' <summary>The per-frame upkeep of a sound slot (br.Update); a slot that holds no sound yet has none. PedContext.RunReaction runs it on every pass, also before its sound is first made.</summary>
        Public Sub UpdateSound(sound As br)
            If sound IsNot Nothing Then sound.Update()
        End Sub
#End Region

#Region "Per-frame work"
        Private _lastFrame As Integer = -1

        ''' <summary>
        ''' The library's per-frame work (timed effects, forces, sounds), done at most once a frame;
        ''' AnimationTicker calls it every tick.
        ''' </summary>
        Public Sub Update()
            Dim frame As Integer = GTA.Game.FrameCount
            If frame = _lastFrame Then Return
            _lastFrame = frame
            UpdateTimedEffects()
            UpdatePendingDeletions()
            KeepDictsLoaded()
            UpdateNoCollisionJobs()
            AttachmentData.UpdateAll()
            br.UpdateAll()
        End Sub
#End Region

        ''' <summary>Runs the library's per-frame work; the host starts it like every script.</summary>
        Public Class AnimationTicker
            Inherits Script

            Public Sub New()
                AddHandler Tick, AddressOf OnTick
            End Sub

            Private Sub OnTick(sender As Object, e As EventArgs)
                Animation.Update()
            End Sub
        End Class

        ''' <summary>
        ''' Holds the shared EffectAnchor: Refresh creates the hidden prop when it is missing, IsValid
        ''' tells whether it exists.
        ''' </summary>
        Public Class ObjectHandle
            Public Sub Refresh()
                If EffectAnchor IsNot Nothing AndAlso EffectAnchor.Exists() Then Return
                Dim model As New Model(PropModel)
                If Not model.IsInCdImage Then Return
                If Not model.IsLoaded Then
                    model.Request()
                    Return
                End If
                Dim anchor As Prop = World.CreateProp(model, Vector3.Zero, Vector3.Zero, False, False)
                If anchor Is Nothing Then Return
                anchor.FreezePosition = True
                anchor.IsVisible = False
                [Function].Call(Hash.SET_ENTITY_COLLISION, anchor, False, False)
                model.MarkAsNoLongerNeeded()
                EffectAnchor = anchor
            End Sub

            Public Function IsValid() As Boolean
                Return EffectAnchor IsNot Nothing AndAlso EffectAnchor.Exists()
            End Function
        End Class

        ''' <summary>
        ''' A translation table: Translate gives the text in this language, or the text itself when the
        ''' table holds no entry for it. Entries are read from Languages\&lt;name&gt;.txt beside the mod's
        ''' ini ("original=translation" lines).
        ''' </summary>
        Public Class LanguageTable
            Private _entries As Dictionary(Of String, String)

            Public Function Translate(text As String) As String
                If text Is Nothing Then Return text
                If _entries Is Nothing Then Load()
                Dim translated As String = Nothing
                If _entries.TryGetValue(text, translated) Then Return translated
                Return text
            End Function

            Private Sub Load()
                _entries = New Dictionary(Of String, String)
                Try
                    Dim folder As String = If(IniPath <> "", IO.Path.GetDirectoryName(IO.Path.GetFullPath(IniPath)), IO.Directory.GetCurrentDirectory())
                    Dim file As String = IO.Path.Combine(folder, "Languages", Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName & ".txt")
                    If Not IO.File.Exists(file) Then Return
                    For Each line As String In IO.File.ReadAllLines(file)
                        Dim split As Integer = line.IndexOf("="c)
                        If split > 0 Then _entries(line.Substring(0, split)) = line.Substring(split + 1)
                    Next
                Catch ex As Exception
                End Try
            End Sub
        End Class
    End Module
End Namespace
