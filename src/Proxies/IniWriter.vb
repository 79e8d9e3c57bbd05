''' <summary>Calls of the form (IniFile, String, String, String): IniFile.WriteIniString(key, section, value).</summary>
Friend NotInheritable Class IniWriter
    ''' <summary>
    ''' Writes a string value under the given key and section through WriteIniString, after casting
    ''' the first argument to IniFile.
    ''' </summary>
    Friend Shared ibi As Action(Of Object, String, String, String) = Sub(ini As Object, k As String, s As String, v As String) DirectCast(ini, IniStorage.IniFile).WriteIniString(k, s, v)
    ''' <summary>
    ''' Handler, WriteSlot, WriteTarget and Writer each copy ibi during initialization; they are
    ''' separate fields that start out holding the same delegate.
    ''' </summary>
    Friend Shared Handler As Action(Of Object, String, String, String) = ibi
    Friend Shared WriteSlot As Action(Of Object, String, String, String) = ibi
    Friend Shared WriteTarget As Action(Of Object, String, String, String) = ibi
    Friend Shared Writer As Action(Of Object, String, String, String) = ibi

    ''' <summary>
    ''' Write, WriteValue and ibk only pass their four values to the slot; a slot of Nothing throws
    ''' NullReferenceException.
    ''' </summary>
    Friend Shared Sub Write(ini As Object, key As String, section As String, value As String, slot As Action(Of Object, String, String, String))
        slot(ini, key, section, value)
    End Sub

    Friend Shared Sub WriteValue(ini As Object, key As String, section As String, value As String, slot As Action(Of Object, String, String, String))
        slot(ini, key, section, value)
    End Sub

    Friend Shared Sub ibk(ini As Object, key As String, section As String, value As String, slot As Action(Of Object, String, String, String))
        slot(ini, key, section, value)
    End Sub
End Class
