''' <summary>Calls of the form (Object, String) As String.</summary>
Friend NotInheritable Class SettingFormatter
    ''' <summary>
    ''' CType converts the first argument to LanguageTable and Game.Animation.Translate looks up b
    ''' in it; no other field aliases this delegate.
    ''' </summary>
    Friend Shared TextTarget As Func(Of Object, String, String) = Function(a, b) Global.Game.Animation.Translate(CType(a, Global.Game.Animation.LanguageTable), b)
    ''' <summary>
    ''' Casts to Incidents and builds a key from b.
    ''' </summary>
    Friend Shared BoneTarget As Func(Of Object, String, String) = Function(a, b) DirectCast(a, Global.Menu.ScriptHost.Incidents).BuildKey(b)
    ''' <summary>
    ''' Handler, FormatSlot, FormatHandler, FormatTarget and kfc all copy BoneTarget at
    ''' initialization and must stay below it.
    ''' </summary>
    Friend Shared Handler As Func(Of Object, String, String) = BoneTarget
    Friend Shared FormatSlot As Func(Of Object, String, String) = BoneTarget
    Friend Shared FormatHandler As Func(Of Object, String, String) = BoneTarget
    Friend Shared FormatTarget As Func(Of Object, String, String) = BoneTarget
    Friend Shared kfc As Func(Of Object, String, String) = BoneTarget

    ''' <summary>
    ''' Format and kfg are identical; the slot decides between translation and key building.
    ''' </summary>
    Friend Shared Function Format(a As Object, b As String, slot As Func(Of Object, String, String)) As String
        Return slot(a, b)
    End Function

    Friend Shared Function kfg(a As Object, b As String, slot As Func(Of Object, String, String)) As String
        Return slot(a, b)
    End Function
End Class
