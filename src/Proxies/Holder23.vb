''' <summary>Calls of the form (IniFile, String, String, Color, Boolean) As Color: IniFile.ReadColor(key, section, default, defaultIfNotFound).</summary>
Friend NotInheritable Class Holder23
    Friend Shared Holder23Slot01 As Func(Of Object, String, String, System.Drawing.Color, Boolean, System.Drawing.Color) = Function(ini As Object, k As String, s As String, v As System.Drawing.Color, d As Boolean) DirectCast(ini, IniStorage.IniFile).ReadColor(k, s, v, d)

    Friend Shared Function Read(ini As Object, key As String, section As String, value As System.Drawing.Color, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, System.Drawing.Color, Boolean, System.Drawing.Color)) As System.Drawing.Color
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function
End Class
