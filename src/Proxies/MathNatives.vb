''' <summary>Calls of the form (Double) As String: Conversions.ToString(Double).</summary>
Friend NotInheritable Class MathNatives
    ''' <summary>
    ''' Formats a Double through the VB runtime conversion; for example, 3 gives "3".
    ''' </summary>
    Friend Shared jgb As Func(Of Double, String) = Function(v As Double) Microsoft.VisualBasic.CompilerServices.Conversions.ToString(v)
    ''' <summary>
    ''' The three slots start as the same delegate as jgb. Reassigning one later leaves jgb and the
    ''' other slots on the original conversion.
    ''' </summary>
    Friend Shared EvaluateSlot As Func(Of Double, String) = jgb
    Friend Shared FormatHandler As Func(Of Double, String) = jgb
    Friend Shared FormatSlot As Func(Of Double, String) = jgb

    ''' <summary>
    ''' Evaluate, Format and jgc are identical pass-throughs, so the result depends only on the slot
    ''' the caller supplies.
    ''' </summary>
    Friend Shared Function Evaluate(v As Double, slot As Func(Of Double, String)) As String
        Return slot(v)
    End Function

    Friend Shared Function Format(v As Double, slot As Func(Of Double, String)) As String
        Return slot(v)
    End Function

    Friend Shared Function jgc(v As Double, slot As Func(Of Double, String)) As String
        Return slot(v)
    End Function
End Class
