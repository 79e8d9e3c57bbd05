''' <summary>Calls of the form (Single) As Single.</summary>
Friend NotInheritable Class MathUtil3
    ''' <summary>
    ''' The Func(Of Single, Single) type selects the Single overload of Math.Abs, so -1.5F gives
    ''' 1.5F. The four aliases below share this delegate.
    ''' </summary>
    Friend Shared AbsCall As Func(Of Single, Single) = AddressOf System.Math.Abs
    Friend Shared AbsOp As Func(Of Single, Single) = AbsCall
    Friend Shared Absolute As Func(Of Single, Single) = AbsCall
    Friend Shared EvaluateHandler As Func(Of Single, Single) = AbsCall
    Friend Shared jws As Func(Of Single, Single) = AbsCall

    ''' <summary>
    ''' Abs, Evaluate and jwt pass the value to the slot unchanged and return whatever that delegate
    ''' returns.
    ''' </summary>
    Friend Shared Function Abs(value As Single, slot As Func(Of Single, Single)) As Single
        Return slot(value)
    End Function

    Friend Shared Function Evaluate(value As Single, slot As Func(Of Single, Single)) As Single
        Return slot(value)
    End Function

    Friend Shared Function jwt(value As Single, slot As Func(Of Single, Single)) As Single
        Return slot(value)
    End Function
End Class
