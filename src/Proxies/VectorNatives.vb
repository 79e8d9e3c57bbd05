''' <summary>Calls of the form (IniFile, String, String, Vector3): IniFile.WriteVector3(key, section, value).</summary>
Friend NotInheritable Class VectorNatives
    ''' <summary>
    ''' Casts the untyped ini argument to IniStorage.IniFile before writing the vector, so passing
    ''' any other object makes DirectCast throw InvalidCastException.
    ''' </summary>
    Friend Shared ker As Action(Of Object, String, String, GTA.Math.Vector3) = Sub(ini As Object, k As String, s As String, v As GTA.Math.Vector3) DirectCast(ini, IniStorage.IniFile).WriteVector3(k, s, v)
    ''' <summary>
    ''' Copies ker's delegate when the type initialises. ker is declared above, so the copy is never
    ''' Nothing, and reassigning either field later leaves the other unchanged.
    ''' </summary>
    Friend Shared WriteSlot As Action(Of Object, String, String, GTA.Math.Vector3) = ker

    ''' <summary>
    ''' Forwards all four arguments unchanged, so what gets written depends entirely on the slot the
    ''' caller passes.
    ''' </summary>
    Friend Shared Sub kes(ini As Object, key As String, section As String, value As GTA.Math.Vector3, slot As Action(Of Object, String, String, GTA.Math.Vector3))
        slot(ini, key, section, value)
    End Sub

    ''' <summary>
    ''' Has the same body as kes; a slot of Nothing makes the call throw NullReferenceException.
    ''' </summary>
    Friend Shared Sub Write(ini As Object, key As String, section As String, value As GTA.Math.Vector3, slot As Action(Of Object, String, String, GTA.Math.Vector3))
        slot(ini, key, section, value)
    End Sub
End Class
