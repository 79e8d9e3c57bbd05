''' <summary>Calls of the form (IniFile, String, String, String, Boolean) As String: IniFile.ReadString(key, section, default, defaultIfNotFound).</summary>
Friend NotInheritable Class FileQuery
    ''' <summary>
    ''' DirectCast needs ini to be an IniStorage.IniFile: another type throws InvalidCastException,
    ''' and Nothing gets past the cast but fails with NullReferenceException at ReadString. The
    ''' other arguments keep their order key, section, value, defaultIfNotFound.
    ''' </summary>
    Friend Shared iaz As Func(Of Object, String, String, String, Boolean, String) = Function(ini As Object, k As String, s As String, v As String, d As Boolean) DirectCast(ini, IniStorage.IniFile).ReadString(k, s, v, d)
    ''' <summary>
    ''' This and the three fields after it copy iaz's reference during initialization, which depends
    ''' on iaz being declared above them.
    ''' </summary>
    Friend Shared ReadSlot As Func(Of Object, String, String, String, Boolean, String) = iaz
    Friend Shared ReadTarget As Func(Of Object, String, String, String, Boolean, String) = iaz
    Friend Shared ReadTextSlot As Func(Of Object, String, String, String, Boolean, String) = iaz
    Friend Shared Reader As Func(Of Object, String, String, String, Boolean, String) = iaz

    ''' <summary>
    ''' Read, ReadText, ReadValue and iba return whatever the slot returns; none of them consults
    ''' iaz or its copies unless the caller passes one in.
    ''' </summary>
    Friend Shared Function Read(ini As Object, key As String, section As String, value As String, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, String, Boolean, String)) As String
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function

    Friend Shared Function ReadText(ini As Object, key As String, section As String, value As String, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, String, Boolean, String)) As String
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function

    Friend Shared Function ReadValue(ini As Object, key As String, section As String, value As String, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, String, Boolean, String)) As String
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function

    Friend Shared Function iba(ini As Object, key As String, section As String, value As String, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, String, Boolean, String)) As String
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function
End Class
