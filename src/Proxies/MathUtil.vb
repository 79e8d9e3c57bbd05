''' <summary>Calls of the form (Double, Double) As Double.</summary>
Friend NotInheritable Class MathUtil
    ''' <summary>
    ''' Backing delegate for Math.Min(Double, Double). Min() returns it, and each Min-style alias
    ''' below copies this reference when the type initialises. If either argument is NaN, Math.Min
    ''' returns NaN.
    ''' </summary>
    Private Shared _Min As Func(Of Double, Double, Double) = AddressOf System.Math.Min
    Friend Shared Function Min() As Func(Of Double, Double, Double)
        Return _Min
    End Function
    ''' <summary>
    ''' MinCall through ThresholdLimit all hold the same Min delegate, but each is an independent
    ''' field: replacing one later changes neither _Min nor the others. For example, Apply(3, 7,
    ''' MinSlot) returns 3.
    ''' </summary>
    Friend Shared MinCall As Func(Of Double, Double, Double) = _Min
    Friend Shared MinHandler As Func(Of Double, Double, Double) = _Min
    Friend Shared MinOp As Func(Of Double, Double, Double) = _Min
    Friend Shared MinProxy As Func(Of Double, Double, Double) = _Min
    Friend Shared MinSlot As Func(Of Double, Double, Double) = _Min
    Friend Shared MinTarget As Func(Of Double, Double, Double) = _Min
    Friend Shared Target As Func(Of Double, Double, Double) = _Min
    Friend Shared igj As Func(Of Double, Double, Double) = _Min
    Friend Shared FirstHandler As Func(Of Double, Double, Double) = _Min
    Friend Shared IntensityLimit As Func(Of Double, Double, Double) = _Min
    Friend Shared LimitFn As Func(Of Double, Double, Double) = _Min
    Friend Shared CombineOp As Func(Of Double, Double, Double) = _Min
    Friend Shared ThresholdLimit As Func(Of Double, Double, Double) = _Min
    ''' <summary>
    ''' Shared field initialisers run in declaration order. The Max aliases below read _Max, so they
    ''' must stay after this line, or they would capture Nothing.
    ''' </summary>
    Private Shared _Max As Func(Of Double, Double, Double) = AddressOf System.Math.Max
    Friend Shared Function Max() As Func(Of Double, Double, Double)
        Return _Max
    End Function
    ''' <summary>
    ''' MaxHandler through ScaleOp share the Max delegate. For example, Apply(3, 7, ScaleOp) returns
    ''' 7; no multiplication takes place.
    ''' </summary>
    Friend Shared MaxHandler As Func(Of Double, Double, Double) = _Max
    Friend Shared MaxOp As Func(Of Double, Double, Double) = _Max
    Friend Shared MaxSlot As Func(Of Double, Double, Double) = _Max
    Friend Shared Maximum As Func(Of Double, Double, Double) = _Max
    Friend Shared igi As Func(Of Double, Double, Double) = _Max
    Friend Shared SecondHandler As Func(Of Double, Double, Double) = _Max
    Friend Shared ScaleOp As Func(Of Double, Double, Double) = _Max
    ''' <summary>
    ''' Key subtracts instead of choosing: Apply(3, 7, Key) gives -4, so argument order matters
    ''' here, unlike with Min or Max.
    ''' </summary>
    Friend Shared Key As Func(Of Double, Double, Double) = Function(a, b) a - b

    ''' <summary>
    ''' Apply and every wrapper below are identical pass-throughs. Only the slot argument decides
    ''' whether the call takes a minimum, a maximum or a difference.
    ''' </summary>
    Friend Shared Function Apply(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    Friend Shared Function Choose(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    Friend Shared Function Combine(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    Friend Shared Function Compute(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    Friend Shared Function Difference(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    Friend Shared Function Invoke(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    Friend Shared Function Limit(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    ''' <summary>
    ''' This three-argument Max overloads the parameterless Max() accessor. Passing MinSlot still
    ''' yields the smaller value, because the method name does not select the operation.
    ''' </summary>
    Friend Shared Function Max(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    ''' <summary>
    ''' Likewise, Min(3, 7, MaxOp) returns 7.
    ''' </summary>
    Friend Shared Function Min(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    Friend Shared Function Pick(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    Friend Shared Function Run(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    Friend Shared Function Scale(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function

    Friend Shared Function igm(a As Double, b As Double, slot As Func(Of Double, Double, Double)) As Double
        Return slot(a, b)
    End Function
End Class
