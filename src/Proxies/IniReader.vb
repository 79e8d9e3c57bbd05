''' <summary>Calls of the form (IniFile, String, String, Keys, Boolean) As Keys: IniFile.ReadKeys(key, section, default, defaultIfNotFound).</summary>
Friend NotInheritable Class IniReader
    ''' <summary>
    ''' Reads a key binding through IniFile.ReadKeys; the first argument is cast to IniFile, so any
    ''' other type throws InvalidCastException.
    ''' </summary>
    Friend Shared ifp As Func(Of Object, String, String, System.Windows.Forms.Keys, Boolean, System.Windows.Forms.Keys) = Function(ini As Object, k As String, s As String, v As System.Windows.Forms.Keys, d As Boolean) DirectCast(ini, IniStorage.IniFile).ReadKeys(k, s, v, d)
    ''' <summary>
    ''' ReadSlot is a copy of ifp taken during shared initialization; assigning ifp afterwards does
    ''' not redirect it.
    ''' </summary>
    Friend Shared ReadSlot As Func(Of Object, String, String, System.Windows.Forms.Keys, Boolean, System.Windows.Forms.Keys) = ifp

    ''' <summary>
    ''' Read and ifq can replace each other: both pass the five values unchanged to the given slot
    ''' and return its Keys result.
    ''' </summary>
    Friend Shared Function Read(ini As Object, key As String, section As String, value As System.Windows.Forms.Keys, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, System.Windows.Forms.Keys, Boolean, System.Windows.Forms.Keys)) As System.Windows.Forms.Keys
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function

    Friend Shared Function ifq(ini As Object, key As String, section As String, value As System.Windows.Forms.Keys, defaultIfNotFound As Boolean, slot As Func(Of Object, String, String, System.Windows.Forms.Keys, Boolean, System.Windows.Forms.Keys)) As System.Windows.Forms.Keys
        Return slot(ini, key, section, value, defaultIfNotFound)
    End Function
End Class
