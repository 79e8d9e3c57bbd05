''' <summary>Calls of the form (Integer, Integer) As Integer: Math.Min (LimitCall: a hit capped at 10) and Math.Max (Select: a tap count raised to at least 2).</summary>
Friend NotInheritable Class IntMath
    Friend Shared LimitCall As Func(Of Integer, Integer, Integer) = AddressOf System.Math.Min
    Friend Shared [Select] As Func(Of Integer, Integer, Integer) = AddressOf System.Math.Max

    Friend Shared Function Limit(a As Integer, b As Integer, slot As Func(Of Integer, Integer, Integer)) As Integer
        Return slot(a, b)
    End Function

    Friend Shared Function Invoke(a As Integer, b As Integer, slot As Func(Of Integer, Integer, Integer)) As Integer
        Return slot(a, b)
    End Function
End Class
