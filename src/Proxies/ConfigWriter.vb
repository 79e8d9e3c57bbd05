''' <summary>Calls of the form (IniFile, String, String, Boolean): writes a Boolean key as the text IniFile.ReadBool reads back (IniFile.WriteIniString(key, section, CStr(value))).</summary>
Friend NotInheritable Class ConfigWriter
    ''' <summary>
    ''' CStr of a Boolean yields "True" or "False", and that text is written with WriteIniString
    ''' under key k in section s. A non-IniFile ini throws at the cast.
    ''' </summary>
    Friend Shared lfu As Action(Of Object, String, String, Boolean) = Sub(ini As Object, k As String, s As String, v As Boolean) DirectCast(ini, IniStorage.IniFile).WriteIniString(k, s, CStr(v))
    ''' <summary>
    ''' FlagTarget and WriteSlot copy lfu at initialisation, so all three start as the same
    ''' delegate.
    ''' </summary>
    Friend Shared FlagTarget As Action(Of Object, String, String, Boolean) = lfu
    Friend Shared WriteSlot As Action(Of Object, String, String, Boolean) = lfu

    ''' <summary>
    ''' Write, WriteFlag and lfv differ only in name.
    ''' </summary>
    Friend Shared Sub Write(ini As Object, key As String, section As String, value As Boolean, slot As Action(Of Object, String, String, Boolean))
        slot(ini, key, section, value)
    End Sub

    Friend Shared Sub WriteFlag(ini As Object, key As String, section As String, value As Boolean, slot As Action(Of Object, String, String, Boolean))
        slot(ini, key, section, value)
    End Sub

    Friend Shared Sub lfv(ini As Object, key As String, section As String, value As Boolean, slot As Action(Of Object, String, String, Boolean))
        slot(ini, key, section, value)
    End Sub
End Class
