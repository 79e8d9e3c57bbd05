''' <summary>Calls of the form (Object) As Integer.</summary>
Friend NotInheritable Class EntityKeys
    ''' <summary>
    ''' Each call advances the Random passed in and returns a value from 0 up to, but not including,
    ''' Integer.MaxValue.
    ''' </summary>
    Friend Shared KeyTarget As Func(Of Object, Integer) = Function(a) CType(a, Random).Next()
    Friend Shared GetKeyHandler As Func(Of Object, Integer) = Function(a) CType(a, GTA.Entity).Handle
    ''' <summary>
    ''' CStr converts non-strings first, so jcc(1234) returns 4, the length of "1234".
    ''' </summary>
    Friend Shared jcc As Func(Of Object, Integer) = Function(a) CStr(a).Length
    ''' <summary>
    ''' ValueGetter is the source for GetHealth, ValueOp, HealthKey, StateKey, jck, jcb, Health,
    ''' Level, Value and RangeKey, so all of them return Health.
    ''' </summary>
    Friend Shared ValueGetter As Func(Of Object, Integer) = Function(a) CType(a, GTA.Entity).Health
    ''' <summary>
    ''' KeyGetter and MaxHealth copy jca.
    ''' </summary>
    Friend Shared jca As Func(Of Object, Integer) = Function(a) CType(a, GTA.Entity).MaxHealth
    Friend Shared State As Func(Of Object, Integer) = Function(a) CType(a, GTA.Entity).Alpha
    Friend Shared Target01 As Func(Of Object, Integer) = Function(a) CType(a, GTA.Script).Interval
    ''' <summary>
    ''' AmmoKey reads Health just as ValueGetter does, but it casts to GTA.Ped, so it accepts only
    ''' peds. Op copies it.
    ''' </summary>
    Friend Shared AmmoKey As Func(Of Object, Integer) = Function(a) CType(a, GTA.Ped).Health
    ''' <summary>
    ''' The distance to the player character is measured again on each call. CInt rounds halves to
    ''' even, so 12.5 gives 12, 13.5 gives 14 and 12.6 gives 13.
    ''' </summary>
    Friend Shared DistanceSlot As Func(Of Object, Integer) = Function(a) CInt(CType(a, GTA.Entity).Position.DistanceTo(GTA.Game.Player.Character.Position))
    ''' <summary>
    ''' a must be a GTA.Player. Target copies LevelKey.
    ''' </summary>
    Friend Shared LevelKey As Func(Of Object, Integer) = Function(a) CType(a, GTA.Player).WantedLevel
    ''' <summary>
    ''' Most copies below take GetKeyHandler, the handle reader, as their source. Each copy is fixed
    ''' at initialization and ignores later assignments to its source.
    ''' </summary>
    Friend Shared GetKeyCall As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared jbx As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared HandleGetter As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared HandleKind As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared GetHealth As Func(Of Object, Integer) = ValueGetter
    Friend Shared Key As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared Handle As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared Target As Func(Of Object, Integer) = LevelKey
    Friend Shared ValueOp As Func(Of Object, Integer) = ValueGetter
    Friend Shared KeyGetter As Func(Of Object, Integer) = jca
    Friend Shared KeyOp As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared HealthKey As Func(Of Object, Integer) = ValueGetter
    Friend Shared StateKey As Func(Of Object, Integer) = ValueGetter
    Friend Shared KeyFunc As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared HandleKey As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared jck As Func(Of Object, Integer) = ValueGetter
    Friend Shared jcb As Func(Of Object, Integer) = ValueGetter
    Friend Shared GetKeyFn As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared HandleRef As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared MaxHealth As Func(Of Object, Integer) = jca
    Friend Shared Health As Func(Of Object, Integer) = ValueGetter
    Friend Shared Handler As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared Op As Func(Of Object, Integer) = AmmoKey
    Friend Shared KeyHandler As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared HandleFn As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared HandleSlot As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared KeyKind1 As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared Level As Func(Of Object, Integer) = ValueGetter
    Friend Shared Value As Func(Of Object, Integer) = ValueGetter
    Friend Shared RangeKey As Func(Of Object, Integer) = ValueGetter
    Friend Shared GetKeyTarget As Func(Of Object, Integer) = GetKeyHandler
    Friend Shared HandleToken As Func(Of Object, Integer) = GetKeyHandler

    ''' <summary>
    ''' All ten functions return slot(a) unchanged, so the delegate decides the value:
    ''' GetHandle(ped, Health) returns the ped's health, not its handle.
    ''' </summary>
    Friend Shared Function [Get](a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function GetHandle(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function GetKey(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function GetValue(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function KeyOf(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function Read(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function ReadInt(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function Run(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function jcr(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function
End Class
