''' <summary>Calls of the form (ModEntry, Integer) As Model: ModEntry.ResolveModel(delay).</summary>
Friend NotInheritable Class Bones
    ''' <summary>
    ''' CShort narrows the delay to a Short before ResolveModel runs, so values outside -32768 to
    ''' 32767 throw OverflowException; for example, 500 passes through as 500.
    ''' </summary>
    Friend Shared itx As Func(Of Object, Integer, GTA.Model) = Function(e As Object, d As Integer) DirectCast(e, Menu2.ModManager.ModEntry).ResolveModel(CShort(d))
    Friend Shared ity As Func(Of Object, Integer, GTA.Model) = itx
    Friend Shared ModelAccessor As Func(Of Object, Integer, GTA.Model) = itx
    Friend Shared ModelAction As Func(Of Object, Integer, GTA.Model) = itx

    ''' <summary>
    ''' GetModel and itz are the same forwarder. The narrowing above applies only when slot is itx
    ''' or one of its aliases.
    ''' </summary>
    Friend Shared Function GetModel(entry As Object, delay As Integer, slot As Func(Of Object, Integer, GTA.Model)) As GTA.Model
        Return slot(entry, delay)
    End Function

    Friend Shared Function itz(entry As Object, delay As Integer, slot As Func(Of Object, Integer, GTA.Model)) As GTA.Model
        Return slot(entry, delay)
    End Function
End Class
