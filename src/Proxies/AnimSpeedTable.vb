''' <summary>Calls of the form (String) As Double: Conversions.ToDouble(String).</summary>
Friend NotInheritable Class AnimSpeedTable
    ''' <summary>
    ''' jwa uses the Visual Basic runtime conversion. Nothing gives 0, a numeric string is parsed
    ''' using the current culture, and text that is not a number throws InvalidCastException.
    ''' </summary>
    Friend Shared jwa As Func(Of String, Double) = Function(s As String) Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(s)
    Friend Shared LookupTarget As Func(Of String, Double) = jwa

    ''' <summary>
    ''' Lookup and jwb both just run the slot, and LookupTarget copies jwa.
    ''' </summary>
    Friend Shared Function Lookup(s As String, slot As Func(Of String, Double)) As Double
        Return slot(s)
    End Function

    Friend Shared Function jwb(s As String, slot As Func(Of String, Double)) As Double
        Return slot(s)
    End Function
End Class
