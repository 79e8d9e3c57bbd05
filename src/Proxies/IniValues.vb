''' <summary>Calls of the form (IniFile, String, String, Boolean, Boolean) As Boolean: IniFile.ReadBool(key, section, default, defaultIfNotFound).</summary>
Friend NotInheritable Class IniValues
    ''' <summary>
    ''' Casts the first argument to IniFile and returns ReadBool's result for the key and section,
    ''' passing value and defaultIfNotFound through unchanged.
    ''' </summary>
    Friend Shared job As Func(Of Object, String, String, Boolean, Boolean, Boolean) = Function(ini As Object, k As String, s As String, v As Boolean, d As Boolean) DirectCast(ini, IniStorage.IniFile).ReadBool(k, s, v, d)
    ''' <summary>
    ''' ReadSlot and ReadBoolSlot both copy job as it was initialized above, so all three start as
    ''' one delegate but can be reassigned separately.
    ''' </summary>
    Friend Shared ReadSlot As Func(Of Object, String, String, Boolean, Boolean, Boolean) = job
    Friend Shared ReadBoolSlot As Func(Of Object, String, String, Boolean, Boolean, Boolean) = job

    ''' <summary>
    ''' Read, ReadBool and joc have identical bodies; the slot that is passed decides what gets
    ''' read, not the wrapper that is called.
    ''' </summary>
    Friend Shared Function Read(ini As Object, key As String, section As String, value As Boolean, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, Boolean, Boolean, Boolean)) As Boolean
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function

    Friend Shared Function ReadBool(ini As Object, key As String, section As String, value As Boolean, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, Boolean, Boolean, Boolean)) As Boolean
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function

    Friend Shared Function joc(ini As Object, key As String, section As String, value As Boolean, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, Boolean, Boolean, Boolean)) As Boolean
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function
End Class
