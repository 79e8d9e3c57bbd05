''' <summary>Calls of the form (Object) As Integer.</summary>
Friend NotInheritable Class Holder05
    ''' <summary>
    ''' Slot02 converts with CType to FieldInfo and returns its metadata token; Slot01 casts to
    ''' ModEntry and returns GetModelHash.
    ''' </summary>
    Friend Shared Holder05Slot02 As Func(Of Object, Integer) = Function(f) CType(f, Reflection.FieldInfo).MetadataToken
    Friend Shared Holder05Slot01 As Func(Of Object, Integer) = Function(a) DirectCast(a, Global.Menu2.ModManager.ModEntry).GetModelHash()

    ''' <summary>
    ''' Invoke and llt both only run the slot.
    ''' </summary>
    Friend Shared Function Invoke(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function llt(a As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(a)
    End Function
End Class
