' Part of the stand-in for the game's script host API (v2): GTA.Native (Function.Call, the native
' hashes the mod names, arguments). Natives the mod's work depends on are served from the stand-in's
' world; the others are recorded in StandIn.Natives.
Imports System.Collections.Generic
Imports GTA.Math

Namespace GTA.Native
    ''' <summary>The natives the mod names (values as the game knows them; a raw value the mod passes is served under the same member).</summary>
    Public Enum Hash As ULong
        PLAYER_PED_ID = &HD80958FC74E988A6UL
        PLAYER_ID = &H4F8644AF03D0E0D6UL
        GET_PLAYER_PED = &H43A66C31C68491C0UL
        DOES_ENTITY_EXIST = &H7239B21A38F536BAUL
        DELETE_ENTITY = &HAE3CBE5BF394C9C9UL
        GET_ENTITY_COORDS = &H3FEF770D40960D5AUL
        SET_ENTITY_COORDS = &H6843DA7060A026BUL
        SET_ENTITY_COORDS_NO_OFFSET = &H239A3351AC1DA385UL
        GET_ENTITY_HEADING = &HE83D4F9BA2A38914UL
        SET_ENTITY_HEADING = &H8E2530AA8ADA980EUL
        GET_ENTITY_ROTATION = &HAFBD61CC738D9EB9UL
        SET_ENTITY_ROTATION = &H8524A8B0171D5E07UL
        GET_ENTITY_VELOCITY = &H4805D2B1D8CF94A9UL
        SET_ENTITY_VELOCITY = &H1C99BB7B6E96D16FUL
        GET_ENTITY_HEALTH = &HEEF059FAD016D209UL
        SET_ENTITY_HEALTH = &H6B76DC1F3AE6E6A3UL
        GET_ENTITY_MAX_HEALTH = &H15D757606D170C3CUL
        SET_ENTITY_MAX_HEALTH = &H166E7CF68597D8B5UL
        IS_ENTITY_DEAD = &H5F9532F3B5CC2551UL
        GET_ENTITY_MODEL = &H9F47B058362C84B5UL
        SET_ENTITY_VISIBLE = &HEA1C610A04DB6BBBUL
        IS_ENTITY_VISIBLE = &H47D6F43D77935C75UL
        SET_ENTITY_ALPHA = &H44A0870B7E92D7C0UL
        RESET_ENTITY_ALPHA = &H9B1E824FFBB7027AUL
        FREEZE_ENTITY_POSITION = &H428CA6DBD1094446UL
        SET_ENTITY_COLLISION = &H1A9205C1B9EE827FUL
        SET_ENTITY_INVINCIBLE = &H3882114BDE571AD4UL
        SET_ENTITY_HAS_GRAVITY = &H4A4722448F18EEF5UL
        SET_ENTITY_AS_MISSION_ENTITY = &HAD738C3085FE7E11UL
        SET_ENTITY_AS_NO_LONGER_NEEDED = &HB736A491E64A32CFUL
        SET_ENTITY_LOD_DIST = &H5927F96A78577363UL
        ATTACH_ENTITY_TO_ENTITY = &H6B9BBD38AB0796DFUL
        DETACH_ENTITY = &H961AC54BF0613F5DUL
        IS_ENTITY_ATTACHED = &HB346476EF1A64897UL
        IS_ENTITY_ATTACHED_TO_ENTITY = &HEFBE71898A993728UL
        APPLY_FORCE_TO_ENTITY = &HC5F68BE9613E2D18UL
        GET_OFFSET_FROM_ENTITY_IN_WORLD_COORDS = &H1899F328B0E12848UL
        GET_OFFSET_FROM_ENTITY_GIVEN_WORLD_COORDS = &H2274BC1C4885E333UL
        GET_ENTITY_BONE_INDEX_BY_NAME = &HFB71170B7E76ACBAUL
        GET_PED_BONE_COORDS = &H17C07FC640E86B4EUL
        GET_PED_BONE_INDEX = &H3F428D08BE5AAE31UL
        GET_WORLD_POSITION_OF_ENTITY_BONE = &H44A8FCB8ED227738UL
        IS_ENTITY_A_PED = &H524AC5ECEA15343EUL
        IS_ENTITY_A_VEHICLE = &H6AC7003FA6E5575EUL
        IS_ENTITY_AN_OBJECT = &H8D68C8FD0FACA94EUL
        IS_ENTITY_STATIC = &H1218E6886D3D8327UL
        IS_ENTITY_PLAYING_ANIM = &H1F0B79228E461EC9UL
        HAS_ENTITY_CLEAR_LOS_TO_ENTITY = &HFCDFF7B72D23A1ACUL
        HAS_ENTITY_CLEAR_LOS_TO_ENTITY_IN_FRONT = &H267D00AF114F17AUL
        SET_ENTITY_ANIM_SPEED = &H28D1A16553C51776UL
        SET_ENTITY_ANIM_CURRENT_TIME = &H4487C259F0F70977UL
        GET_ENTITY_ANIM_CURRENT_TIME = &H346D81500D088F42UL
        GET_ENTITY_ANIM_TOTAL_TIME = &H50BD2730B191E360UL
        REQUEST_ANIM_DICT = &HD3BD40951412FEF6UL
        HAS_ANIM_DICT_LOADED = &HD031A9162D01088CUL
        REMOVE_ANIM_DICT = &HF66A602F829E2A06UL
        TASK_PLAY_ANIM = &HEA47FE3719165B94UL
        TASK_PLAY_ANIM_ADVANCED = &H83CDB10EA29B370BUL
        STOP_ANIM_TASK = &H97FF36A1D40EA00AUL
        CLEAR_PED_TASKS = &HE1EF3C1216AFF2CDUL
        CLEAR_PED_TASKS_IMMEDIATELY = &HAAA34F8A7CB32098UL
        CLEAR_PED_SECONDARY_TASK = &H176CECF6F920D707UL
        TASK_LEAVE_VEHICLE = &HD3DBCE61A490BE02UL
        SET_PED_TO_RAGDOLL = &HAE99FB955581844AUL
        SET_PED_CAN_RAGDOLL = &HB128377056A54E2AUL
        CAN_PED_RAGDOLL = &H128F79EDCECE4FD5UL
        IS_PED_RAGDOLL = &H47E4E977581C5B55UL
        IS_PED_INJURED = &H84A2DD9AC37C35C1UL
        IS_PED_MALE = &H6D9F5FAA7488BA46UL
        IS_PED_HUMAN = &HB980061DA992779DUL
        IS_PED_IN_ANY_VEHICLE = &H997ABD671D25CA0BUL
        SET_PED_CONFIG_FLAG = &H1913FE4CBF41C463UL
        GET_PED_CONFIG_FLAG = &H7EE53118C892B513UL
        SET_PED_COMBAT_ATTRIBUTES = &H9F7794730795E019UL
        SET_PED_COMPONENT_VARIATION = &H262B14F48D29DE80UL
        SET_PED_DEFAULT_COMPONENT_VARIATION = &H45EEE61580806D63UL
        IS_PED_COMPONENT_VARIATION_VALID = &HE825F6B6CEA7671DUL
        SET_PED_LOD_MULTIPLIER = &HDC2C5C242AAC342BUL
        RESURRECT_PED = &H71BC8E838B9C6035UL
        REVIVE_INJURED_PED = &H8D8ACD8388CD99CEUL
        CLONE_PED_TO_TARGET = &HE952D6431689AD9AUL
        DISABLE_PED_PAIN_AUDIO = &HA9A41C1E940FB0E8UL
        STOP_PED_SPEAKING = &H9D64D7405520E3D3UL
        STOP_CURRENT_PLAYING_AMBIENT_SPEECH = &HB8BEC0CA6F0EDB0FUL
        STOP_CURRENT_PLAYING_SPEECH = &H7A73D05A607734C7UL
        SET_AMBIENT_VOICE_NAME = &H6C8065A3B780185BUL
        PLAY_PAIN = &HBC9AE166038A5CECUL
        _PLAY_AMBIENT_SPEECH1 = &H8E04FEDD28D42462UL
        START_ENTITY_FIRE = &HF6A9D9708F6F23DFUL
        STOP_ENTITY_FIRE = &H7F0DD2EBBB651AFFUL
        SET_PLAYER_MODEL = &HA1CADD00108836UL
        SET_PLAYER_WANTED_LEVEL = &H39FF19C64EF7DA5BUL
        SET_EVERYONE_IGNORE_PLAYER = &H8EEDA153AD141BA4UL
        SET_POLICE_IGNORE_PLAYER = &H32C62AA929C2DA6AUL
        REQUEST_SCRIPT_AUDIO_BANK = &H2F844A8B08D76685UL
        REQUEST_AMBIENT_AUDIO_BANK = &HFE02FFBED8CA9D99UL
        REQUEST_MISSION_AUDIO_BANK = &H7345BDD95E62E0F2UL
        _START_SCREEN_EFFECT = &H2206BF9A37B7F724UL
        _STOP_SCREEN_EFFECT = &H68E835A1D0DC0E3UL
        _STOP_ALL_SCREEN_EFFECTS = &HB4EDDC19532BFB85UL
        SET_NIGHTVISION = &H18F621F7A5B1F85DUL
        SET_SEETHROUGH = &H7E08924259E08CE0UL
        SET_GAMEPLAY_CAM_RELATIVE_PITCH = &H6D0858B8EDFD2B7DUL
        SET_GAMEPLAY_CAM_RELATIVE_HEADING = &HB4EC2312F4E5B1F1UL
        SHAKE_GAMEPLAY_CAM = &HFD55E49555E017CFUL
        SET_VEHICLE_DAMAGE = &HA1DD317EA8FD4F29UL
        SET_TRAIN_SPEED = &HAA0BC91BE0B796E3UL
        DISPLAY_ONSCREEN_KEYBOARD = &HDC833F2568DBF6UL
        UPDATE_ONSCREEN_KEYBOARD = &HCF2B696BBF945AEUL
        GET_ONSCREEN_KEYBOARD_RESULT = &H8362B09B91893647UL
        IS_CONTROL_PRESSED = &HF3A21BCD95725A4AUL
        IS_CONTROL_JUST_PRESSED = &H580417101DDB492FUL
        IS_DISABLED_CONTROL_PRESSED = &HE2587F8CBBD87B1DUL
        DISABLE_CONTROL_ACTION = &HFE99B66D079CF6BCUL
        GET_GAME_TIMER = &H9CD27B0045628463UL
        GET_FRAME_TIME = &H15C40837039FFAF7UL
        SET_TIME_SCALE = &H1D408577D440E81EUL
        GET_HASH_KEY = &HD24D37CC275948CCUL
        REQUEST_MODEL = &H963D27A58DF860ACUL
        HAS_MODEL_LOADED = &H98A4EB5D89A0C952UL
        IS_MODEL_IN_CDIMAGE = &H35B9E0803292B641UL
        IS_MODEL_VALID = &HC0296A2EDF545E92UL
        SET_MODEL_AS_NO_LONGER_NEEDED = &HE532F5D78798DAABUL
        CREATE_PED = &HD49F9B0955C367DEUL
        CREATE_OBJECT = &H509D5878EB39E842UL
        CREATE_VEHICLE = &HAF35D0D2583051B0UL
        GET_GROUND_Z_FOR_3D_COORD = &HC906A7DAB05C8D2BUL
        PLAY_SOUND_FROM_ENTITY = &HE65F427EB70AB1EDUL
        PLAY_SOUND_FRONTEND = &H67C540AA08E4A6F5UL
        PLAY_SOUND_FROM_COORD = &H8D8686B622B88120UL
        GET_SOUND_ID = &H430386FE9BF80B45UL
        STOP_SOUND = &HA3B0C41BA5CC0BB5UL
        RELEASE_SOUND_ID = &H353FC880830B88FAUL
        REQUEST_NAMED_PTFX_ASSET = &HB80D8756B4668AB6UL
        HAS_NAMED_PTFX_ASSET_LOADED = &H8702416E512EC454UL
        _SET_PTFX_ASSET_NEXT_CALL = &H6C38AF3693A69A91UL
        START_PARTICLE_FX_NON_LOOPED_ON_ENTITY = &HD53A3B8DA0809D2UL
        START_PARTICLE_FX_NON_LOOPED_AT_COORD = &H25129531F77B9ED3UL
        START_PARTICLE_FX_NON_LOOPED_ON_PED_BONE = &HE7E72961BA18619UL
        START_PARTICLE_FX_LOOPED_ON_ENTITY = &H1AE42C1660FD6517UL
        START_PARTICLE_FX_LOOPED_ON_PED_BONE = &HF28DA9F38CD1787CUL
        START_PARTICLE_FX_LOOPED_AT_COORD = &HE184F4F0DC5910E7UL
        STOP_PARTICLE_FX_LOOPED = &H8F75998877616996UL
        REMOVE_PARTICLE_FX = &HC401503DFE8D53CFUL
        ADD_EXPLOSION = &HE3AD2BDBAEE269ACUL
        DISPLAY_RADAR = &HA0EBB943C300E693UL
        DISPLAY_HUD = &HA6294919E56FF02AUL
        _SET_TEXT_ENTRY = &H25FBB336DF1804CBUL
        _ADD_TEXT_COMPONENT_STRING = &H6C188BE134E074AAUL
        _DRAW_TEXT = &HCD015E5BB0D96A57UL
        SET_TEXT_SCALE = &H7C837F9A01C34C9UL
        SET_TEXT_FONT = &H66E0276CC5F6B9DAUL
        SET_TEXT_EDGE = &H441603240D202FA6UL
        SET_TEXT_DROPSHADOW = &H465C84BC39F1C351UL
        SET_TEXT_COLOUR = &HBE6B23FFA53FB442UL
        SET_TEXT_CENTRE = &HC02F4DBFB51D988BUL
        DRAW_RECT = &H3A618A217E5154F0UL
        PLAY_FACIAL_ANIM = &HE1E65CA8AC9C00EDUL
        DOES_PARTICLE_FX_LOOPED_EXIST = &H74AFEF0D2E1E409BUL
        SET_PARTICLE_FX_LOOPED_ALPHA = &H726845132380142EUL
        SET_PARTICLE_FX_LOOPED_COLOUR = &H7F8F65877F88783BUL
        SET_PARTICLE_FX_LOOPED_SCALE = &HB44250AAA456492DUL
        SET_PARTICLE_FX_NON_LOOPED_ALPHA = &H77168D722C58B2FCUL
        SET_PARTICLE_FX_NON_LOOPED_COLOUR = &H26143A59EF48B262UL
        ADD_OWNED_EXPLOSION = &H172AA1B624FA1013UL
        ADD_DECAL = &HB302244A1839BDADUL
        HAS_ENTITY_COLLIDED_WITH_ANYTHING = &H8BAD02F0368D9E14UL
        ATTACH_ENTITY_TO_ENTITY_PHYSICALLY = &HC3675780C92F90F9UL
        IS_DISABLED_CONTROL_JUST_PRESSED = &H91AEF906BCA88877UL
        IS_CONTROL_JUST_RELEASED = &H50F940259D3841E6UL
        ENABLE_CONTROL_ACTION = &H351220255D64C155UL
        CLEAR_ENTITY_LAST_WEAPON_DAMAGE = &HAC678E40BE7C74D2UL
        SET_ENTITY_PROOFS = &HFAEE099C6F890BB8UL
        TASK_WRITHE = &HCDDC2B77CE54AC6EUL
        STOP_GAMEPLAY_CAM_SHAKING = &HEF93E9F3D08C178UL
        SET_TIMECYCLE_MODIFIER = &H2C933ABF17A1DF41UL
        SET_TIMECYCLE_MODIFIER_STRENGTH = &H82E7FFCD5B2326B3UL
        CLEAR_TIMECYCLE_MODIFIER = &HF07E7745A236711UL
        SET_PED_MOVE_RATE_OVERRIDE = &H85BF80FA50A39D1UL
        GET_VEHICLE_PED_IS_TRYING_TO_ENTER = &H814FA8BE5449445DUL
        GET_CLOSEST_VEHICLE_NODE = &H240A18690AE96513UL
        APPLY_PED_DAMAGE_PACK = &H46DF918788CB093FUL
        HAS_PED_GOT_WEAPON = &H8DECB02F88F428BCUL
        GIVE_WEAPON_TO_PED = &HBF0FD6E56C964FCBUL
        GET_AMMO_IN_PED_WEAPON = &H15A522136D7F951UL
        _WORLD3D_TO_SCREEN2D = &H34E82F05DF2974F5UL
        _GET_LAST_INPUT_METHOD = &HA571D46727E2B718UL
        STAT_SET_INT = &HB3271D7AB655B441UL
        STAT_GET_INT = &H767FBC2AC802EF3DUL
        SET_PED_SOURCE_OF_DEATH = &H4B1A9A8DC6E6ED16UL
        SET_PED_MIN_GROUND_TIME_FOR_STUNGUN = &HFA0675AB151073FAUL
        SET_PED_CAN_RAGDOLL_FROM_PLAYER_IMPACT = &HDF993EE5E90ABA25UL
        SET_PED_CAN_BE_KNOCKED_OFF_VEHICLE = &H7A6535691B477C48UL
        SET_PARTICLE_FX_LOOPED_OFFSETS = &HF7DDEBEC43483C43UL
        REQUEST_COLLISION_AT_COORD = &H7503F7948F491A7UL
        DO_SCREEN_FADE_OUT = &H891B5B39AC6302AFUL
        DO_SCREEN_FADE_IN = &HD4E8E24955024033UL
        IS_SCREEN_FADED_OUT = &HB16FCE9DDC7BA182UL
        IS_SCREEN_FADED_IN = &H5A859503B0C08678UL
        APPLY_DAMAGE_TO_PED = &H697157CED63F18D4UL
    End Enum

    Public Class InputArgument
        Friend ReadOnly Value As Object

        Public Sub New(value As Object)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            If Value Is Nothing Then Return "null"
            If TypeOf Value Is Single Then Return CSng(Value).ToString("0.###", System.Globalization.CultureInfo.InvariantCulture)
            If TypeOf Value Is String Then Return """" & CStr(Value) & """"
            Return Value.ToString()
        End Function

        Public Shared Widening Operator CType(value As Boolean) As InputArgument
            Return New InputArgument(value)
        End Operator
        Public Shared Widening Operator CType(value As Integer) As InputArgument
            Return New InputArgument(value)
        End Operator
        Public Shared Widening Operator CType(value As UInteger) As InputArgument
            Return New InputArgument(CInt(If(value > Integer.MaxValue, CLng(value) - 4294967296L, CLng(value))))
        End Operator
        Public Shared Widening Operator CType(value As Byte) As InputArgument
            Return New InputArgument(CInt(value))
        End Operator
        Public Shared Widening Operator CType(value As SByte) As InputArgument
            Return New InputArgument(CInt(value))
        End Operator
        Public Shared Widening Operator CType(value As Short) As InputArgument
            Return New InputArgument(CInt(value))
        End Operator
        Public Shared Widening Operator CType(value As UShort) As InputArgument
            Return New InputArgument(CInt(value))
        End Operator
        Public Shared Widening Operator CType(value As Char) As InputArgument
            Return New InputArgument(CInt(AscW(value)))
        End Operator
        Public Shared Widening Operator CType(value As Single) As InputArgument
            Return New InputArgument(value)
        End Operator
        Public Shared Widening Operator CType(value As Double) As InputArgument
            Return New InputArgument(CSng(value))
        End Operator
        Public Shared Widening Operator CType(value As String) As InputArgument
            Return New InputArgument(value)
        End Operator
        ''' <summary>
        ''' A null entity is passed as handle 0 in this stub, whereas the library's conversion reads
        ''' the handle of the object it is given, so a null there throws instead of becoming 0. The
        ''' same holds for the Ped, Vehicle, Prop, Blip and Camera conversions below.
        ''' </summary>
        Public Shared Widening Operator CType(value As Entity) As InputArgument
            Return New InputArgument(If(value Is Nothing, 0, value.Handle))
        End Operator
        Public Shared Widening Operator CType(value As Ped) As InputArgument
            Return New InputArgument(If(value Is Nothing, 0, value.Handle))
        End Operator
        Public Shared Widening Operator CType(value As Vehicle) As InputArgument
            Return New InputArgument(If(value Is Nothing, 0, value.Handle))
        End Operator
        Public Shared Widening Operator CType(value As Prop) As InputArgument
            Return New InputArgument(If(value Is Nothing, 0, value.Handle))
        End Operator
        ''' <summary>
        ''' The player argument is ignored and 0 is always passed. The library passes the player's
        ''' own handle, so a native served here cannot tell one player from another.
        ''' </summary>
        Public Shared Widening Operator CType(value As Player) As InputArgument
            Return New InputArgument(0)
        End Operator
        Public Shared Widening Operator CType(value As Model) As InputArgument
            Return New InputArgument(value.Hash)
        End Operator
        Public Shared Widening Operator CType(value As Blip) As InputArgument
            Return New InputArgument(If(value Is Nothing, 0, value.Handle))
        End Operator
        Public Shared Widening Operator CType(value As Camera) As InputArgument
            Return New InputArgument(If(value Is Nothing, 0, value.Handle))
        End Operator
    End Class

    ''' <summary>A value a native writes back (a pointer argument).</summary>
    Public Class OutputArgument
        Inherits InputArgument

        ''' <summary>
        ''' Holds the written value as a plain object rather than native memory. Only natives that
        ''' `Serve` handles and that call `Args.Out` ever set it. For any other native, `GetResult`
        ''' gives back the initial value, or the default of T when there was none, and never
        ''' something the game wrote.
        ''' </summary>
        Friend Result As Object

        Public Sub New()
            MyBase.New(Nothing)
        End Sub

        Public Sub New(initialValue As Object)
            MyBase.New(Nothing)
            Result = initialValue
        End Sub

        Public Function GetResult(Of T)() As T
            Return [Function].Convert(Of T)(Result)
        End Function

        Public Overrides Function ToString() As String
            Return "out"
        End Function
    End Class

    Public NotInheritable Class [Function]
        Private Sub New()
        End Sub

        Private Shared _ptfxAsset As String = ""
        Private Shared _nextFx As Integer = 1
        Private Shared _nextSound As Integer = 1
        Private Shared _textParts As New List(Of String)
        Private Shared _textStyle As String = ""
        Private Shared _kbState As Integer = 3
        Private Shared _kbAnswer As String
        Private Shared ReadOnly _loaded As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly _loopedFx As New HashSet(Of Integer)
        Private Shared ReadOnly _stats As New Dictionary(Of Integer, Integer)

        Friend Shared Sub Clear()
            _ptfxAsset = ""
            _textParts.Clear()
            _textStyle = ""
            _kbState = 3
            _kbAnswer = Nothing
            _loaded.Clear()
            _loopedFx.Clear()
            _stats.Clear()
        End Sub

        Public Shared Sub [Call](hash As Hash, ParamArray arguments As InputArgument())
            Invoke(hash, arguments)
        End Sub

        Public Shared Function [Call](Of T)(hash As Hash, ParamArray arguments As InputArgument()) As T
            Return Convert(Of T)(Invoke(hash, arguments))
        End Function

        Friend Shared Function Convert(Of T)(value As Object) As T
            If value Is Nothing Then Return Nothing
            Dim tt As Type = GetType(T)
            If GetType(Entity).IsAssignableFrom(tt) Then
                Dim h As Integer = CInt(value)
                If h = 0 Then Return Nothing
                Dim e As Entity
                If tt Is GetType(Ped) Then
                    e = New Ped(h)
                ElseIf tt Is GetType(Vehicle) Then
                    e = New Vehicle(h)
                ElseIf tt Is GetType(Prop) Then
                    e = New Prop(h)
                Else
                    e = Entity.FromHandle(h)
                End If
                Return DirectCast(CObj(e), T)
            End If
            If tt Is GetType(Model) Then Return DirectCast(CObj(New Model(CInt(value))), T)
            If TypeOf value Is T Then Return DirectCast(value, T)
            If TypeOf value Is Boolean Then value = If(CBool(value), 1, 0)
            Return CTypeDynamic(Of T)(value)
        End Function

        ''' <summary>
        ''' A native with no case in `Serve`, or one that clears `Served`, is only written to
        ''' `StandIn.Note` with its arguments. Where no case returns a value, the caller gets
        ''' Nothing, which `Convert` turns into the default of T. The game would instead run the
        ''' native and return its real result.
        ''' </summary>
        Private Shared Function Invoke(hash As Hash, a As InputArgument()) As Object
            If a Is Nothing Then a = New InputArgument() {}
            Dim args As New Args(a)
            Dim r As Object = Serve(hash, args)
            If Not args.Served Then
                Dim parts As New List(Of String)
                For Each x In a
                    parts.Add(If(x Is Nothing, "null", x.ToString()))
                Next
                StandIn.Note(hash.ToString() & "(" & String.Join(", ", parts) & ")")
            End If
            Return r
        End Function

        Private NotInheritable Class Args
            Private ReadOnly _a As InputArgument()
            Public Served As Boolean = True

            Public Sub New(a As InputArgument())
                _a = a
            End Sub

            Public Function O(i As Integer) As Object
                If i >= _a.Length OrElse _a(i) Is Nothing Then Return Nothing
                Return _a(i).Value
            End Function

            Public Function I(index As Integer) As Integer
                Dim v = O(index)
                If v Is Nothing Then Return 0
                If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
                If TypeOf v Is String Then Return 0
                Return CInt(v)
            End Function

            Public Function F(index As Integer) As Single
                Dim v = O(index)
                If v Is Nothing OrElse TypeOf v Is String Then Return 0
                If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
                Return CSng(v)
            End Function

            Public Function B(index As Integer) As Boolean
                Return I(index) <> 0
            End Function

            Public Function S(index As Integer) As String
                Dim v = O(index)
                Return If(v Is Nothing, Nothing, v.ToString())
            End Function

            Public Function V(index As Integer) As Vector3
                Return New Vector3(F(index), F(index + 1), F(index + 2))
            End Function

            Public Function E(index As Integer) As EntityState
                Return StandIn.GetState(I(index))
            End Function

            Public Sub Out(index As Integer, value As Object)
                If index < _a.Length AndAlso TypeOf _a(index) Is OutputArgument Then DirectCast(_a(index), OutputArgument).Result = value
            End Sub
        End Class

        Private Shared Function Label(h As Integer) As String
            Return StandIn.EntityLabel(h)
        End Function

        Private Shared Function Serve(hash As Hash, a As Args) As Object
            Dim e As EntityState = a.E(0)
            Select Case hash
                Case Hash.PLAYER_PED_ID : Return StandIn.PlayerPedHandle
                Case Hash.GET_PLAYER_PED : Return StandIn.PlayerPedHandle
                Case Hash.PLAYER_ID : Return 0
                Case Hash.DOES_ENTITY_EXIST : Return e IsNot Nothing
                Case Hash.DELETE_ENTITY
                    StandIn.DeleteEntity(If(TypeOf a.O(0) Is Integer, a.I(0), 0))
                    Return Nothing
                Case Hash.GET_ENTITY_COORDS : Return If(e Is Nothing, Vector3.Zero, StandIn.WorldPosition(e))
                Case Hash.SET_ENTITY_COORDS, Hash.SET_ENTITY_COORDS_NO_OFFSET
                    If e IsNot Nothing Then e.Position = a.V(1) : e.VehicleHandle = 0
                    Return Nothing
                Case Hash.GET_ENTITY_HEADING : Return If(e Is Nothing, 0.0F, PedOf(e).Heading)
                Case Hash.SET_ENTITY_HEADING
                    If e IsNot Nothing Then e.Rotation = New Vector3(e.Rotation.X, e.Rotation.Y, a.F(1))
                    Return Nothing
                Case Hash.GET_ENTITY_ROTATION : Return If(e Is Nothing, Vector3.Zero, StandIn.WorldRotation(e))
                Case Hash.SET_ENTITY_ROTATION
                    If e IsNot Nothing Then e.Rotation = a.V(1)
                    Return Nothing
                Case Hash.GET_ENTITY_VELOCITY : Return If(e Is Nothing, Vector3.Zero, e.Velocity)
                Case Hash.SET_ENTITY_VELOCITY
                    If e IsNot Nothing Then e.Velocity = a.V(1)
                    Return Nothing
                Case Hash.SET_TRAIN_SPEED
                    If e IsNot Nothing Then Veh(e).Speed = a.F(1)
                    Return Nothing
                Case Hash.GET_ENTITY_HEALTH : Return If(e Is Nothing, 0, e.Health)
                Case Hash.SET_ENTITY_HEALTH
                    If e IsNot Nothing Then Ent(e).Health = a.I(1)
                    Return Nothing
                Case Hash.GET_ENTITY_MAX_HEALTH : Return If(e Is Nothing, 0, e.MaxHealth)
                Case Hash.SET_ENTITY_MAX_HEALTH
                    If e IsNot Nothing Then e.MaxHealth = a.I(1)
                    Return Nothing
                Case Hash.IS_ENTITY_DEAD : Return e Is Nothing OrElse e.Dead
                Case Hash.IS_PED_INJURED : Return e Is Nothing OrElse e.Dead OrElse e.Health < 100
                Case Hash.GET_ENTITY_MODEL : Return If(e Is Nothing, 0, e.ModelHash)
                Case Hash.SET_ENTITY_VISIBLE
                    If e IsNot Nothing Then Ent(e).IsVisible = a.B(1)
                    Return Nothing
                Case Hash.IS_ENTITY_VISIBLE : Return e IsNot Nothing AndAlso e.Visible
                Case Hash.SET_ENTITY_ALPHA
                    If e IsNot Nothing Then e.Alpha = a.I(1)
                    Return Nothing
                Case Hash.RESET_ENTITY_ALPHA
                    If e IsNot Nothing Then e.Alpha = 255
                    Return Nothing
                Case Hash.FREEZE_ENTITY_POSITION
                    If e IsNot Nothing Then Ent(e).FreezePosition = a.B(1)
                    Return Nothing
                Case Hash.IS_ENTITY_STATIC : Return e IsNot Nothing AndAlso e.Frozen
                Case Hash.SET_ENTITY_COLLISION
                    If e IsNot Nothing Then e.Collision = a.B(1)
                    Return Nothing
                Case Hash.SET_ENTITY_INVINCIBLE
                    If e IsNot Nothing Then e.Invincible = a.B(1)
                    Return Nothing
                Case Hash.SET_ENTITY_HAS_GRAVITY
                    If e IsNot Nothing Then e.Gravity = a.B(1)
                    Return Nothing
                Case Hash.SET_ENTITY_AS_MISSION_ENTITY
                    If e IsNot Nothing Then e.Persistent = True
                    Return Nothing
                Case Hash.SET_ENTITY_AS_NO_LONGER_NEEDED
                    If e IsNot Nothing Then e.Persistent = False
                    Return Nothing
                Case Hash.ATTACH_ENTITY_TO_ENTITY
                    StandIn.Attach(a.I(0), a.I(1), a.I(2), a.V(3), a.V(6))
                    Return Nothing
                Case Hash.DETACH_ENTITY
                    StandIn.Detach(a.I(0))
                    Return Nothing
                Case Hash.IS_ENTITY_ATTACHED : Return e IsNot Nothing AndAlso e.AttachedTo <> 0
                Case Hash.IS_ENTITY_ATTACHED_TO_ENTITY : Return e IsNot Nothing AndAlso e.AttachedTo <> 0 AndAlso e.AttachedTo = a.I(1)
                Case Hash.APPLY_FORCE_TO_ENTITY
                    If e IsNot Nothing Then
                        Dim f As Vector3 = a.V(2)
                        If a.B(10) Then f = StandIn.OffsetToWorld(e, f) - StandIn.WorldPosition(e)
                        Ent(e).ApplyForce(f)
                    End If
                    Return Nothing
                Case Hash.GET_OFFSET_FROM_ENTITY_IN_WORLD_COORDS : Return If(e Is Nothing, a.V(1), StandIn.OffsetToWorld(e, a.V(1)))
                Case Hash.GET_OFFSET_FROM_ENTITY_GIVEN_WORLD_COORDS : Return If(e Is Nothing, Vector3.Zero, StandIn.WorldToOffset(e, a.V(1)))
                Case Hash.GET_ENTITY_BONE_INDEX_BY_NAME : Return StandIn.BoneIndexByName(e, a.S(1))
                ' Gives back the bone id it was passed, unchanged. In the game this native maps a
                ' bone id to a different skeleton index.
                Case Hash.GET_PED_BONE_INDEX : Return If(e Is Nothing, -1, a.I(1))
                Case Hash.GET_WORLD_POSITION_OF_ENTITY_BONE : Return If(e Is Nothing, Vector3.Zero, StandIn.OffsetToWorld(e, StandIn.BoneOffset(e, a.I(1))))
                Case Hash.GET_PED_BONE_COORDS : Return If(e Is Nothing, Vector3.Zero, StandIn.OffsetToWorld(e, StandIn.BoneOffset(e, a.I(1)) + a.V(2)))
                Case Hash.IS_ENTITY_A_PED : Return e IsNot Nothing AndAlso e.Kind = EntityKind.Ped
                Case Hash.IS_ENTITY_A_VEHICLE : Return e IsNot Nothing AndAlso e.Kind = EntityKind.Vehicle
                Case Hash.IS_ENTITY_AN_OBJECT : Return e IsNot Nothing AndAlso e.Kind = EntityKind.Prop
                Case Hash.IS_ENTITY_PLAYING_ANIM : Return StandIn.IsPlayingAnim(StandIn.AnimOf(e, a.S(1), a.S(2)), a.S(1), a.S(2))
                Case Hash.SET_ENTITY_ANIM_SPEED
                    Dim st = StandIn.AnimOf(e, a.S(1), a.S(2))
                    If StandIn.IsPlayingAnim(st, a.S(1), a.S(2)) Then StandIn.SetAnimSpeed(st, a.F(3))
                    Return Nothing
                Case Hash.SET_ENTITY_ANIM_CURRENT_TIME
                    Dim st = StandIn.AnimOf(e, a.S(1), a.S(2))
                    If StandIn.IsPlayingAnim(st, a.S(1), a.S(2)) Then StandIn.SetAnimPhase(st, a.F(3))
                    Return Nothing
                Case Hash.GET_ENTITY_ANIM_CURRENT_TIME
                    Dim st = StandIn.AnimOf(e, a.S(1), a.S(2))
                    Return If(StandIn.IsPlayingAnim(st, a.S(1), a.S(2)), StandIn.AnimPhase(st), 0.0F)
                ' Every animation reports the same `StandIn.AnimLength`, whatever dictionary and
                ' name are asked for. In the game each clip has its own length.
                Case Hash.GET_ENTITY_ANIM_TOTAL_TIME : Return CSng(StandIn.AnimLength)
                ' Loading is instant in this stub: the name goes into `_loaded` at request time,
                ' so `HAS_ANIM_DICT_LOADED` or `HAS_NAMED_PTFX_ASSET_LOADED` is true on the very
                ' next call. In the game such a wait loop would normally run for several frames.
                Case Hash.REQUEST_ANIM_DICT, Hash.REQUEST_NAMED_PTFX_ASSET
                    _loaded.Add(a.S(0))
                    a.Served = False
                    Return Nothing
                Case Hash.REMOVE_ANIM_DICT
                    _loaded.Remove(a.S(0))
                    a.Served = False
                    Return Nothing
                Case Hash.REQUEST_MODEL, Hash.SET_MODEL_AS_NO_LONGER_NEEDED
                    a.Served = False
                    Return Nothing
                Case Hash.HAS_ANIM_DICT_LOADED, Hash.HAS_NAMED_PTFX_ASSET_LOADED : Return _loaded.Contains(a.S(0))
                Case Hash.PLAY_FACIAL_ANIM
                    StandIn.Log("anim", Label(a.I(0)) & " facial " & a.S(2) & " " & a.S(1))
                    Return Nothing
                Case Hash.DOES_PARTICLE_FX_LOOPED_EXIST : Return _loopedFx.Contains(a.I(0))
                Case Hash.HAS_ENTITY_COLLIDED_WITH_ANYTHING : Return e IsNot Nothing AndAlso e.HasCollided
                Case Hash.ATTACH_ENTITY_TO_ENTITY_PHYSICALLY
                    StandIn.Attach(a.I(0), a.I(1), a.I(3), a.V(4), a.V(10))
                    Return Nothing
                Case Hash.ADD_OWNED_EXPLOSION
                    StandIn.Log("explosion", StandIn.Format(a.V(1)) & " type " & a.I(4) & " damage " & a.F(5) & " by " & Label(a.I(0)))
                    Return Nothing
                Case Hash.ADD_DECAL
                    StandIn.Log("decal", "type " & a.I(0) & " at " & StandIn.Format(a.V(1)))
                    Return 1
                Case Hash.APPLY_PED_DAMAGE_PACK
                    StandIn.Log("blood", Label(a.I(0)) & " " & a.S(1))
                    Return Nothing
                Case Hash.TASK_WRITHE
                    If e IsNot Nothing Then e.Task = "Writhe" : e.MoveTarget = Nothing
                    a.Served = False
                    Return Nothing
                Case Hash.STOP_GAMEPLAY_CAM_SHAKING
                    GameplayCamera.StopShaking()
                    Return Nothing
                Case Hash.SET_TIMECYCLE_MODIFIER
                    StandIn.Log("screen", "timecycle " & a.S(0))
                    Return Nothing
                Case Hash.SET_TIMECYCLE_MODIFIER_STRENGTH
                    StandIn.Log("screen", "timecycle strength " & a.F(0).ToString(System.Globalization.CultureInfo.InvariantCulture))
                    Return Nothing
                Case Hash.CLEAR_TIMECYCLE_MODIFIER
                    StandIn.Log("screen", "timecycle cleared")
                    Return Nothing
                ' Always reports no vehicle, so code that watches a ped walking up to a car never
                ' sees one here.
                Case Hash.GET_VEHICLE_PED_IS_TRYING_TO_ENTER : Return 0
                Case Hash._WORLD3D_TO_SCREEN2D
                    Dim p As System.Drawing.Point = UI.WorldToScreen(a.V(0))
                    Dim seen As Boolean = Not p.IsEmpty
                    a.Out(3, If(seen, CSng(p.X / UI.WIDTH), -1.0F))
                    a.Out(4, If(seen, CSng(p.Y / UI.HEIGHT), -1.0F))
                    Return seen
                Case Hash._GET_LAST_INPUT_METHOD : Return Not StandIn.LastInputWasPad
                Case Hash.STAT_SET_INT
                    _stats(a.I(0)) = a.I(1)
                    a.Served = False
                    Return True
                Case Hash.STAT_GET_INT
                    Dim v As Integer
                    _stats.TryGetValue(a.I(0), v)
                    a.Out(1, v)
                    Return True
                Case Hash.DO_SCREEN_FADE_OUT
                    GTA.Game.FadeScreenOut(a.I(0))
                    Return Nothing
                Case Hash.DO_SCREEN_FADE_IN
                    GTA.Game.FadeScreenIn(a.I(0))
                    Return Nothing
                Case Hash.IS_SCREEN_FADED_OUT : Return GTA.Game.IsScreenFadedOut
                Case Hash.IS_SCREEN_FADED_IN : Return GTA.Game.IsScreenFadedIn
                Case Hash.APPLY_DAMAGE_TO_PED
                    If e IsNot Nothing AndAlso Not e.Invincible Then
                        StandIn.Log("damage", Label(e.Handle) & " " & a.I(1))
                        Ent(e).Health = e.Health - a.I(1)
                    End If
                    Return Nothing
                Case Hash.HAS_PED_GOT_WEAPON : Return e IsNot Nothing AndAlso PedOf(e).Weapons.HasWeapon(CType(a.I(1), WeaponHash))
                Case Hash.GIVE_WEAPON_TO_PED
                    If e IsNot Nothing Then PedOf(e).Weapons.Give(CType(a.I(1), WeaponHash), a.I(2), a.B(4), a.B(3))
                    Return Nothing
                Case Hash.GET_AMMO_IN_PED_WEAPON : Return If(e Is Nothing, 0, PedOf(e).Weapons(CType(a.I(1), WeaponHash)).Ammo)
                ' Reports a node at the queried X and Y, with Z set to `StandIn.GroundZ`, and
                ' always returns true. The game searches for the nearest road node, which usually
                ' lies elsewhere.
                Case Hash.GET_CLOSEST_VEHICLE_NODE
                    a.Out(3, New Vector3(a.F(0), a.F(1), StandIn.GroundZ))
                    Return True
                Case Hash.REQUEST_SCRIPT_AUDIO_BANK, Hash.REQUEST_AMBIENT_AUDIO_BANK, Hash.REQUEST_MISSION_AUDIO_BANK
                    a.Served = False
                    Return True
                ' Any nonzero hash counts as valid, present and loaded, with no request needed
                ' first. The game returns false for hashes that name no model and for models still
                ' streaming.
                Case Hash.HAS_MODEL_LOADED, Hash.IS_MODEL_IN_CDIMAGE, Hash.IS_MODEL_VALID : Return a.I(0) <> 0
                Case Hash.TASK_PLAY_ANIM
                    StandIn.PlayAnim(e, a.S(1), a.S(2), a.I(5), a.I(6), a.F(3))
                    Return Nothing
                Case Hash.TASK_PLAY_ANIM_ADVANCED
                    If e IsNot Nothing Then e.Position = a.V(3) : e.Rotation = a.V(6)
                    StandIn.PlayAnim(e, a.S(1), a.S(2), a.I(11), a.I(12))
                    Return Nothing
                Case Hash.STOP_ANIM_TASK
                    Dim st = StandIn.AnimOf(e, a.S(1), a.S(2))
                    If StandIn.IsPlayingAnim(st, a.S(1), a.S(2)) Then StandIn.StopAnim(st)
                    Return Nothing
                Case Hash.CLEAR_PED_TASKS
                    If e IsNot Nothing Then PedOf(e).Task.ClearAll()
                    Return Nothing
                Case Hash.CLEAR_PED_TASKS_IMMEDIATELY
                    If e IsNot Nothing Then PedOf(e).Task.ClearAllImmediately()
                    Return Nothing
                Case Hash.TASK_LEAVE_VEHICLE
                    If e IsNot Nothing Then PedOf(e).Task.LeaveVehicle(New Vehicle(a.I(1)), True)
                    Return Nothing
                Case Hash.SET_PED_TO_RAGDOLL
                    If e Is Nothing OrElse Not e.CanRagdoll Then Return False
                    StandIn.Ragdoll(e, a.I(1), a.I(3))
                    Return True
                Case Hash.SET_PED_CAN_RAGDOLL
                    If e IsNot Nothing Then e.CanRagdoll = a.B(1)
                    Return Nothing
                Case Hash.CAN_PED_RAGDOLL : Return e IsNot Nothing AndAlso e.CanRagdoll
                Case Hash.IS_PED_RAGDOLL : Return e IsNot Nothing AndAlso e.IsRagdoll
                Case Hash.IS_PED_MALE : Return e IsNot Nothing AndAlso e.IsMale
                Case Hash.IS_PED_HUMAN : Return e IsNot Nothing AndAlso e.Kind = EntityKind.Ped AndAlso PedOf(e).IsHuman
                Case Hash.IS_PED_IN_ANY_VEHICLE : Return e IsNot Nothing AndAlso e.VehicleHandle <> 0
                Case Hash.SET_PED_CONFIG_FLAG
                    If e IsNot Nothing Then e.ConfigFlags(a.I(1)) = a.B(2)
                    Return Nothing
                Case Hash.GET_PED_CONFIG_FLAG
                    Dim v As Boolean
                    Return e IsNot Nothing AndAlso e.ConfigFlags.TryGetValue(a.I(1), v) AndAlso v
                Case Hash.RESURRECT_PED, Hash.REVIVE_INJURED_PED
                    StandIn.Revive(e)
                    Return Nothing
                Case Hash.CLONE_PED_TO_TARGET
                    StandIn.Log("clothes", Label(a.I(1)) & " dressed as " & Label(a.I(0)))
                    Return Nothing
                Case Hash.SET_PED_COMPONENT_VARIATION
                    StandIn.Log("clothes", Label(a.I(0)) & " component " & a.I(1) & " drawable " & a.I(2) & " texture " & a.I(3))
                    Return Nothing
                Case Hash.SET_PED_DEFAULT_COMPONENT_VARIATION
                    StandIn.Log("clothes", Label(a.I(0)) & " default")
                    Return Nothing
                ' Any non-negative drawable is accepted for any existing ped. The game checks the
                ' ped's model for the given component, drawable and texture.
                Case Hash.IS_PED_COMPONENT_VARIATION_VALID : Return e IsNot Nothing AndAlso a.I(2) >= 0
                Case Hash.SET_PLAYER_MODEL
                    If a.I(1) <> 0 Then StandIn.ChangePlayerModel(a.I(1))
                    Return Nothing
                Case Hash.SET_PLAYER_WANTED_LEVEL
                    GTA.Game.Player.WantedLevel = a.I(1)
                    Return Nothing
                Case Hash.PLAY_PAIN
                    StandIn.Log("sound", "pain " & a.I(1) & " from " & Label(a.I(0)))
                    Return Nothing
                Case Hash._PLAY_AMBIENT_SPEECH1
                    StandIn.Log("sound", "speech " & a.S(1) & " from " & Label(a.I(0)))
                    Return Nothing
                Case Hash.START_ENTITY_FIRE
                    StandIn.Log("fire", Label(a.I(0)) & " start")
                    Return 1
                Case Hash.STOP_ENTITY_FIRE
                    StandIn.Log("fire", Label(a.I(0)) & " stop")
                    Return Nothing
                Case Hash._START_SCREEN_EFFECT
                    StandIn.Log("screen", "effect start " & a.S(0) & " " & a.I(1) & If(a.B(2), " looped", ""))
                    Return Nothing
                Case Hash._STOP_SCREEN_EFFECT
                    StandIn.Log("screen", "effect stop " & a.S(0))
                    Return Nothing
                Case Hash._STOP_ALL_SCREEN_EFFECTS
                    StandIn.Log("screen", "effects stop")
                    Return Nothing
                Case Hash.SET_NIGHTVISION
                    StandIn.Log("screen", "nightvision " & a.B(0).ToString().ToLowerInvariant())
                    Return Nothing
                Case Hash.SET_SEETHROUGH
                    StandIn.Log("screen", "thermal " & a.B(0).ToString().ToLowerInvariant())
                    Return Nothing
                Case Hash.DISPLAY_RADAR
                    StandIn.Log("hud", "radar " & a.B(0).ToString().ToLowerInvariant())
                    Return Nothing
                Case Hash.DISPLAY_HUD
                    StandIn.Log("hud", "hud " & a.B(0).ToString().ToLowerInvariant())
                    Return Nothing
                Case Hash.SET_GAMEPLAY_CAM_RELATIVE_PITCH
                    GameplayCamera.RelativePitch = a.F(0)
                    Return Nothing
                Case Hash.SET_GAMEPLAY_CAM_RELATIVE_HEADING
                    GameplayCamera.RelativeHeading = a.F(0)
                    Return Nothing
                Case Hash.SHAKE_GAMEPLAY_CAM
                    StandIn.Log("shake", "gameplay " & a.S(0) & " " & a.F(1))
                    Return Nothing
                Case Hash.SET_VEHICLE_DAMAGE
                    StandIn.Log("vehicle", Label(a.I(0)) & " damage at " & StandIn.Format(a.V(1)) & " " & a.F(4))
                    Return Nothing
                ' The answer is fixed at display time from `StandIn.TakeKeyboardAnswer`, so the
                ' first `UPDATE_ONSCREEN_KEYBOARD` already reports a finished or cancelled
                ' keyboard. In the game the keyboard stays open over many frames while the player
                ' types.
                Case Hash.DISPLAY_ONSCREEN_KEYBOARD
                    StandIn.Log("keyboard", a.S(1) & " default """ & a.S(3) & """ max " & a.I(7))
                    _kbAnswer = StandIn.TakeKeyboardAnswer()
                    _kbState = If(_kbAnswer Is Nothing, 2, 1)
                    StandIn.Log("keyboard", If(_kbAnswer Is Nothing, "cancelled", "entered """ & _kbAnswer & """"))
                    Return Nothing
                Case Hash.UPDATE_ONSCREEN_KEYBOARD : Return _kbState
                Case Hash.GET_ONSCREEN_KEYBOARD_RESULT
                    _kbState = 3
                    Return _kbAnswer
                Case Hash.IS_CONTROL_PRESSED, Hash.IS_DISABLED_CONTROL_PRESSED : Return StandIn.HeldControls.Contains(a.I(1))
                Case Hash.IS_CONTROL_JUST_PRESSED, Hash.IS_DISABLED_CONTROL_JUST_PRESSED : Return StandIn.ControlJustPressed(a.I(1))
                Case Hash.IS_CONTROL_JUST_RELEASED : Return StandIn.ControlJustReleased(a.I(1))
                ' Disabling a control has no effect in this stub: `IS_CONTROL_PRESSED` and
                ' `IS_CONTROL_JUST_PRESSED` still report held controls. In the game, a control
                ' disabled this frame reads as not pressed through those natives and is only seen
                ' by the `IS_DISABLED_` variants.
                Case Hash.DISABLE_CONTROL_ACTION, Hash.ENABLE_CONTROL_ACTION : Return Nothing
                Case Hash.GET_GAME_TIMER : Return StandIn.GameTime
                Case Hash.GET_FRAME_TIME : Return GTA.Game.LastFrameTime
                Case Hash.SET_TIME_SCALE
                    GTA.Game.TimeScale = a.F(0)
                    Return Nothing
                Case Hash.GET_HASH_KEY : Return Model.HashOf(a.S(0))
                Case Hash.CREATE_PED
                    Return World.CreatePed(New Model(a.I(1)), a.V(2), a.F(5)).Handle
                Case Hash.CREATE_VEHICLE
                    Return World.CreateVehicle(New Model(a.I(0)), a.V(1), a.F(4)).Handle
                Case Hash.CREATE_OBJECT
                    Return World.CreateProp(New Model(a.I(0)), a.V(1), a.B(6), False).Handle
                ' Always succeeds and gives the one flat `StandIn.GroundZ` for any coordinate. The
                ' game can return false where collision is not loaded, and reports real terrain
                ' height.
                Case Hash.GET_GROUND_Z_FOR_3D_COORD
                    a.Out(3, StandIn.GroundZ)
                    Return True
                Case Hash.GET_SOUND_ID
                    _nextSound += 1
                    Return _nextSound
                Case Hash.PLAY_SOUND_FROM_ENTITY
                    StandIn.Log("sound", a.S(1) & " " & a.S(3) & " from " & Label(a.I(2)))
                    Return Nothing
                Case Hash.PLAY_SOUND_FRONTEND
                    StandIn.Log("sound", a.S(1) & " " & a.S(2))
                    Return Nothing
                Case Hash.PLAY_SOUND_FROM_COORD
                    StandIn.Log("sound", a.S(1) & " " & a.S(5) & " at " & StandIn.Format(a.V(2)))
                    Return Nothing
                Case Hash.STOP_SOUND
                    StandIn.Log("sound", "stop " & a.I(0))
                    Return Nothing
                Case Hash._SET_PTFX_ASSET_NEXT_CALL
                    _ptfxAsset = a.S(0)
                    Return Nothing
                Case Hash.START_PARTICLE_FX_NON_LOOPED_ON_ENTITY, Hash.START_PARTICLE_FX_LOOPED_ON_ENTITY
                    Return Particle(a.S(0) & " on " & Label(a.I(1)) & " offset " & StandIn.Format(a.V(2)) & " scale " & a.F(8).ToString(System.Globalization.CultureInfo.InvariantCulture), hash = Hash.START_PARTICLE_FX_LOOPED_ON_ENTITY)
                Case Hash.START_PARTICLE_FX_NON_LOOPED_ON_PED_BONE, Hash.START_PARTICLE_FX_LOOPED_ON_PED_BONE
                    Return Particle(a.S(0) & " on " & Label(a.I(1)) & " bone " & a.I(8) & " scale " & a.F(9).ToString(System.Globalization.CultureInfo.InvariantCulture), hash = Hash.START_PARTICLE_FX_LOOPED_ON_PED_BONE)
                Case Hash.START_PARTICLE_FX_NON_LOOPED_AT_COORD, Hash.START_PARTICLE_FX_LOOPED_AT_COORD
                    Return Particle(a.S(0) & " at " & StandIn.Format(a.V(1)) & " scale " & a.F(7).ToString(System.Globalization.CultureInfo.InvariantCulture), hash = Hash.START_PARTICLE_FX_LOOPED_AT_COORD)
                Case Hash.STOP_PARTICLE_FX_LOOPED, Hash.REMOVE_PARTICLE_FX
                    _loopedFx.Remove(a.I(0))
                    StandIn.Log("particle", "stop " & a.I(0))
                    Return Nothing
                Case Hash.ADD_EXPLOSION
                    StandIn.Log("explosion", StandIn.Format(a.V(0)) & " type " & a.I(3) & " damage " & a.F(4))
                    Return Nothing
                Case Hash.HAS_ENTITY_CLEAR_LOS_TO_ENTITY, Hash.HAS_ENTITY_CLEAR_LOS_TO_ENTITY_IN_FRONT
                    Dim t As EntityState = a.E(1)
                    If e Is Nothing OrElse t Is Nothing Then Return False
                    Dim from As Vector3 = StandIn.WorldPosition(e), [to] As Vector3 = StandIn.WorldPosition(t)
                    If hash = Hash.HAS_ENTITY_CLEAR_LOS_TO_ENTITY_IN_FRONT AndAlso Vector3.Dot([to] - from, StandIn.OffsetToWorld(e, Vector3.RelativeFront) - from) <= 0 Then Return False
                    Dim r = World.Raycast(from, [to], IntersectOptions.Everything, New Prop(e.Handle))
                    Return Not r.DitHitAnything OrElse (r.HitEntity IsNot Nothing AndAlso r.HitEntity.Handle = t.Handle)
                Case Hash._SET_TEXT_ENTRY
                    _textParts.Clear()
                    Return Nothing
                Case Hash._ADD_TEXT_COMPONENT_STRING
                    _textParts.Add(a.S(0))
                    Return Nothing
                Case Hash.SET_TEXT_FONT, Hash.SET_TEXT_SCALE, Hash.SET_TEXT_COLOUR, Hash.SET_TEXT_CENTRE, Hash.SET_TEXT_EDGE, Hash.SET_TEXT_DROPSHADOW
                    If hash = Hash.SET_TEXT_FONT Then _textStyle &= " font " & a.I(0)
                    If hash = Hash.SET_TEXT_SCALE Then _textStyle &= " scale " & a.F(1).ToString(System.Globalization.CultureInfo.InvariantCulture)
                    If hash = Hash.SET_TEXT_COLOUR Then _textStyle &= " rgba(" & a.I(0) & "," & a.I(1) & "," & a.I(2) & "," & a.I(3) & ")"
                    If hash = Hash.SET_TEXT_CENTRE AndAlso a.B(0) Then _textStyle &= " centred"
                    Return Nothing
                Case Hash._DRAW_TEXT
                    StandIn.Log("text", """" & String.Join("", _textParts) & """ at " & XY(a.F(0), a.F(1)) & _textStyle)
                    _textParts.Clear()
                    _textStyle = ""
                    Return Nothing
                Case Hash.DRAW_RECT
                    StandIn.Log("rect", XY(a.F(0), a.F(1)) & " size " & XY(a.F(2), a.F(3)) & " rgba(" & a.I(4) & "," & a.I(5) & "," & a.I(6) & "," & a.I(7) & ")")
                    Return Nothing
            End Select
            a.Served = False
            Return Nothing
        End Function

        Private Shared Function Ent(e As EntityState) As Entity
            Return Entity.FromHandle(e.Handle)
        End Function

        Private Shared Function Veh(e As EntityState) As Vehicle
            Return New Vehicle(e.Handle)
        End Function

        Private Shared Function PedOf(e As EntityState) As Ped
            Return New Ped(e.Handle)
        End Function

        Private Shared Function XY(x As Single, y As Single) As String
            Dim c = System.Globalization.CultureInfo.InvariantCulture
            Return x.ToString("0.###", c) & "," & y.ToString("0.###", c)
        End Function

        Private Shared Function Particle(text As String, looped As Boolean) As Integer
            _nextFx += 1
            If looped Then _loopedFx.Add(_nextFx)
            StandIn.Log("particle", If(looped, "looped ", "") & _ptfxAsset & " " & text & " #" & _nextFx)
            Return _nextFx
        End Function
    End Class
End Namespace
