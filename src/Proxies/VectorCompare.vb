''' <summary>Calls of the form (Vector3, Vector3) As Boolean: Vector3 equality and inequality.</summary>
Friend NotInheritable Class VectorCompare
    ''' <summary>
    ''' jfp is inequality and jfq is equality, both through Vector3's own operators. For the same
    ''' pair of vectors they always return opposite results.
    ''' </summary>
    Friend Shared jfp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = Function(a As GTA.Math.Vector3, b As GTA.Math.Vector3) a <> b
    Friend Shared jfq As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = Function(a As GTA.Math.Vector3, b As GTA.Math.Vector3) a = b
    Friend Shared VectorEquals As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfq
    ''' <summary>
    ''' EqualOp holds jfp, the inequality, so a call through it returns True when the vectors
    ''' differ. Like its name, EqualsOp holds jfq.
    ''' </summary>
    Friend Shared EqualOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfp
    Friend Shared EqualsOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfq
    Friend Shared IsEqual As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfq
    Friend Shared Token As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfq
    ''' <summary>
    ''' From here, DiffersCall, DiffersTarget, IsNotEqual, NotEqual, NotEqualOp and Target share
    ''' jfp, while VectorEquals, EqualsOp, IsEqual and Token share jfq.
    ''' </summary>
    Friend Shared DiffersCall As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfp
    Friend Shared DiffersTarget As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfp
    Friend Shared IsNotEqual As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfp
    Friend Shared NotEqual As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfp
    Friend Shared NotEqualOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfp
    Friend Shared Target As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean) = jfp

    ''' <summary>
    ''' Compare, Differs, Invoke, jfr and AreEqual are identical pass-throughs, so the method name
    ''' says nothing about the test. AreEqual with jfp returns True for unequal vectors, and Differs
    ''' with jfq returns True for equal ones.
    ''' </summary>
    Friend Shared Function Compare(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Differs(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Invoke(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function jfr(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function AreEqual(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, Boolean)) As Boolean
        Return slot(a, b)
    End Function
End Class
