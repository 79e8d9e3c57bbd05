''' <summary>Calls of the form (IniFile, String, String, Double, Boolean) As Double: IniFile.ReadDouble(key, section, default, defaultIfNotFound).</summary>
Friend NotInheritable Class iv
    Friend Shared ija As Func(Of Object, String, String, Double, Boolean, Double) = Function(ini As Object, k As String, s As String, v As Double, d As Boolean) DirectCast(ini, IniStorage.IniFile).ReadDouble(k, s, v, d)

    Friend Shared Function ijb(ini As Object, key As String, section As String, value As Double, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, Double, Boolean, Double)) As Double
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function
End Class
