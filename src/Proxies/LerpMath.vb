''' <summary>Calls of the form (Single, Single) As Single.</summary>
Friend NotInheritable Class LerpMath
    ''' <summary>
    ''' No interpolation happens here: jlz, Apply and Minimum return the smaller Single, so (0.5, 2)
    ''' gives 0.5.
    ''' </summary>
    Friend Shared jlz As Func(Of Single, Single, Single) = AddressOf Math.Min
    Friend Shared Apply As Func(Of Single, Single, Single) = jlz
    Friend Shared Minimum As Func(Of Single, Single, Single) = jlz
    ''' <summary>
    ''' jma, Combine and DifferenceOp return the larger value; DifferenceOp does not subtract, so
    ''' (0.5, 2) gives 2.
    ''' </summary>
    Friend Shared jma As Func(Of Single, Single, Single) = AddressOf Math.Max
    Friend Shared Combine As Func(Of Single, Single, Single) = jma
    Friend Shared DifferenceOp As Func(Of Single, Single, Single) = jma

    ''' <summary>
    ''' The four wrappers differ only in name; Min(a, b, jma) would return the maximum.
    ''' </summary>
    Friend Shared Function jmb(a As Single, b As Single, slot As Func(Of Single, Single, Single)) As Single
        Return slot(a, b)
    End Function

    Friend Shared Function Difference(a As Single, b As Single, slot As Func(Of Single, Single, Single)) As Single
        Return slot(a, b)
    End Function

    Friend Shared Function Invoke(a As Single, b As Single, slot As Func(Of Single, Single, Single)) As Single
        Return slot(a, b)
    End Function

    Friend Shared Function Min(a As Single, b As Single, slot As Func(Of Single, Single, Single)) As Single
        Return slot(a, b)
    End Function
End Class
