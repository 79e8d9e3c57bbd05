''' <summary>Calls of the form (Object, Object) As Object: the & operator on two values (Operators.ConcatenateObject).</summary>
Friend NotInheritable Class ListFormatter
    ''' <summary>
    ''' Concatenates the way VB's &amp; does on Object operands: both sides become strings, so 3 and
    ''' "x" give "3x".
    ''' </summary>
    Friend Shared ito As Func(Of Object, Object, Object) = Function(a As Object, b As Object) Microsoft.VisualBasic.CompilerServices.Operators.ConcatenateObject(a, b)
    ''' <summary>
    ''' AppendTarget, JoinAction and Target01 copy ito during initialization.
    ''' </summary>
    Friend Shared AppendTarget As Func(Of Object, Object, Object) = ito
    Friend Shared JoinAction As Func(Of Object, Object, Object) = ito
    Friend Shared Target01 As Func(Of Object, Object, Object) = ito

    ''' <summary>
    ''' Append, Join, Run and itq all call the supplied slot on the two values and return its
    ''' result.
    ''' </summary>
    Friend Shared Function Append(a As Object, b As Object, slot As Func(Of Object, Object, Object)) As Object
        Return slot(a, b)
    End Function

    Friend Shared Function Join(a As Object, b As Object, slot As Func(Of Object, Object, Object)) As Object
        Return slot(a, b)
    End Function

    Friend Shared Function Run(a As Object, b As Object, slot As Func(Of Object, Object, Object)) As Object
        Return slot(a, b)
    End Function

    Friend Shared Function itq(a As Object, b As Object, slot As Func(Of Object, Object, Object)) As Object
        Return slot(a, b)
    End Function
End Class
