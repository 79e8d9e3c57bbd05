''' <summary>Calls of the form (Object) As Integer: the runtime's Conversions.ToInteger(Object).</summary>
Friend NotInheritable Class IntegerConverter
    Friend Shared ConvertSlot As Func(Of Object, Integer) = AddressOf Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger

    Friend Shared Function Convert(value As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(value)
    End Function
End Class
