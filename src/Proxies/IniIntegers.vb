''' <summary>Calls of the form (IniFile, String, String, Integer, Boolean) As Integer: IniFile.ReadInt(key, section, default, defaultIfNotFound). iy is another name for it.</summary>
Friend NotInheritable Class IniIntegers
    Friend Shared ijn As Func(Of Object, String, String, Integer, Boolean, Integer) = Function(ini As Object, k As String, s As String, v As Integer, d As Boolean) DirectCast(ini, IniStorage.IniFile).ReadInt(k, s, v, d)

    Friend Shared Function ijo(ini As Object, key As String, section As String, value As Integer, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, Integer, Boolean, Integer)) As Integer
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function
End Class
