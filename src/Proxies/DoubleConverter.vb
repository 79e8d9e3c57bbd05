''' <summary>Calls of the form (Object) As Double: the runtime's Conversions.ToDouble(Object).</summary>
Friend NotInheritable Class DoubleConverter
    Friend Shared ConvertSlot As Func(Of Object, Double) = AddressOf Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble

    Friend Shared Function Convert(value As Object, slot As Func(Of Object, Double)) As Double
        Return slot(value)
    End Function
End Class
