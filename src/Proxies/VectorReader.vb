''' <summary>Calls of the form (IniFile, String, String, Vector3, Boolean) As Vector3: IniFile.ReadVector3(key, section, default, defaultIfNotFound).</summary>
Friend NotInheritable Class VectorReader
    Friend Shared ReadSlot As Func(Of Object, String, String, GTA.Math.Vector3, Boolean, GTA.Math.Vector3) = Function(ini As Object, k As String, s As String, v As GTA.Math.Vector3, d As Boolean) DirectCast(ini, IniStorage.IniFile).ReadVector3(k, s, v, d)

    Friend Shared Function Read(ini As Object, key As String, section As String, value As GTA.Math.Vector3, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, GTA.Math.Vector3, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function
End Class
