''' <summary>Calls of the form (Double) As Double.</summary>
Friend NotInheritable Class MathUtil2
    ''' <summary>
    ''' Math.Round(Double) rounds half to even: 2.5 gives 2, 3.5 gives 4 and -2.5 gives -2. Every
    ''' other field in this class starts as this same delegate.
    ''' </summary>
    Friend Shared ign As Func(Of Double, Double) = Function(a) Math.Round(a)
    ''' <summary>
    ''' Each alias copies ign's reference once, during type initialisation. Assigning a new lambda
    ''' to one of them, such as RoundSlot, affects neither ign nor the remaining aliases.
    ''' </summary>
    Friend Shared Secondary As Func(Of Double, Double) = ign
    Friend Shared Primary As Func(Of Double, Double) = ign
    Friend Shared RoundProc As Func(Of Double, Double) = ign
    Friend Shared RoundSlot As Func(Of Double, Double) = ign
    Friend Shared RoundOp As Func(Of Double, Double) = ign
    Friend Shared RoundCall As Func(Of Double, Double) = ign
    Friend Shared ConvertFunc As Func(Of Double, Double) = ign
    Friend Shared CalcSlot As Func(Of Double, Double) = ign
    Friend Shared DefaultTarget As Func(Of Double, Double) = ign
    Friend Shared Op As Func(Of Double, Double) = ign
    Friend Shared Target As Func(Of Double, Double) = ign
    Friend Shared RoundHandle As Func(Of Double, Double) = ign
    Friend Shared Slot1 As Func(Of Double, Double) = ign
    Friend Shared RoundFn As Func(Of Double, Double) = ign
    Friend Shared Handler As Func(Of Double, Double) = ign
    Friend Shared CalculateHandler As Func(Of Double, Double) = ign

    ''' <summary>
    ''' All the wrappers here just invoke the supplied slot with the value and add no rounding of
    ''' their own.
    ''' </summary>
    Friend Shared Function Calc(a As Double, slot As Func(Of Double, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function Calculate(a As Double, slot As Func(Of Double, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function Convert(a As Double, slot As Func(Of Double, Double)) As Double
        Return slot(a)
    End Function

    ''' <summary>
    ''' With the default delegate this rounds to nearest: Floor(-2.3, RoundOp) gives -2 and
    ''' Floor(2.7, RoundOp) gives 3.
    ''' </summary>
    Friend Shared Function Floor(a As Double, slot As Func(Of Double, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Double, slot As Func(Of Double, Double)) As Double
        Return slot(a)
    End Function

    ''' <summary>
    ''' With the default slot, Normalize only rounds; Normalize(0.5, Op) returns 0 under
    ''' half-to-even rounding.
    ''' </summary>
    Friend Shared Function Normalize(a As Double, slot As Func(Of Double, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function Round(a As Double, slot As Func(Of Double, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function Transform(a As Double, slot As Func(Of Double, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function igt(a As Double, slot As Func(Of Double, Double)) As Double
        Return slot(a)
    End Function
End Class
