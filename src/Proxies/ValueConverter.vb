''' <summary>Calls of the form (Object) As Integer.</summary>
Friend NotInheritable Class ValueConverter
    Friend Shared ConvertCall As Func(Of Object, Integer) = AddressOf Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger

    Friend Shared Function Convert(value As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(value)
    End Function
End Class
