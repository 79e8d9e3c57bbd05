''' <summary>Calls of the form (IniFile, String, String, Color): IniFile.WriteIniColor(key, section, value).</summary>
Friend NotInheritable Class ColorWriter
    ''' <summary>
    ''' The argument order is key then section, as passed to WriteIniColor here. The ini argument
    ''' must be an IniStorage.IniFile or the DirectCast throws.
    ''' </summary>
    Friend Shared WriteSlot As Action(Of Object, String, String, System.Drawing.Color) = Sub(ini As Object, k As String, s As String, v As System.Drawing.Color) DirectCast(ini, IniStorage.IniFile).WriteIniColor(k, s, v)

    Friend Shared Sub Write(ini As Object, key As String, section As String, value As System.Drawing.Color, slot As Action(Of Object, String, String, System.Drawing.Color))
        slot(ini, key, section, value)
    End Sub
End Class
