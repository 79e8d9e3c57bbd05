''' <summary>Calls of the form (Double, Integer) As Double: Math.Round(Double, Integer).</summary>
Friend NotInheritable Class Rounding
    Friend Shared jww As Func(Of Double, Integer, Double) = Function(v As Double, d As Integer) Math.Round(v, d)

    Friend Shared Function jwx(v As Double, digits As Integer, slot As Func(Of Double, Integer, Double)) As Double
        Return slot(v, digits)
    End Function
End Class
