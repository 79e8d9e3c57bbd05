''' <summary>Calls of the form (GTA.Math.Vector3) As Single.</summary>
Friend NotInheritable Class VectorDistance2
    ''' <summary>
    ''' Euclidean length: (3,4,0) gives 5 and the zero vector gives 0. The field is private, so
    ''' callers reach it only through the Length() and Measure() accessors or the aliases that
    ''' copied it.
    ''' </summary>
    Private Shared _Length As Func(Of GTA.Math.Vector3, Single) = Function(v) v.Length()
    ''' <summary>
    ''' This overload takes no arguments and returns the delegate itself. Length(v, slot) further
    ''' down evaluates a delegate on a vector; VB tells the two apart by their parameter lists.
    ''' </summary>
    Friend Shared Function Length() As Func(Of GTA.Math.Vector3, Single)
        Return _Length
    End Function
    Friend Shared LengthDelegate As Func(Of GTA.Math.Vector3, Single) = _Length
    Friend Shared LengthFn As Func(Of GTA.Math.Vector3, Single) = _Length
    Friend Shared LengthHandler As Func(Of GTA.Math.Vector3, Single) = _Length
    Friend Shared LengthOp As Func(Of GTA.Math.Vector3, Single) = _Length
    Friend Shared LengthSlot As Func(Of GTA.Math.Vector3, Single) = _Length
    Friend Shared LengthTarget As Func(Of GTA.Math.Vector3, Single) = _Length
    ''' <summary>
    ''' Initialised from _Length, which appears above it, so Measure() returns the same length
    ''' delegate. Later changes to _Length do not reach _Measure or any alias.
    ''' </summary>
    Private Shared _Measure As Func(Of GTA.Math.Vector3, Single) = _Length
    Friend Shared Function Measure() As Func(Of GTA.Math.Vector3, Single)
        Return _Measure
    End Function
    Friend Shared Op As Func(Of GTA.Math.Vector3, Single) = _Length
    Friend Shared jqd As Func(Of GTA.Math.Vector3, Single) = _Length

    ''' <summary>
    ''' Apply, Invoke, Length(v, slot), Measure(v, slot), Run and jqe each just call the given slot
    ''' on v.
    ''' </summary>
    Friend Shared Function Apply(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, Single)) As Single
        Return slot(v)
    End Function

    Friend Shared Function Invoke(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, Single)) As Single
        Return slot(v)
    End Function

    Friend Shared Function Length(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, Single)) As Single
        Return slot(v)
    End Function

    Friend Shared Function Measure(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, Single)) As Single
        Return slot(v)
    End Function

    Friend Shared Function Run(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, Single)) As Single
        Return slot(v)
    End Function

    Friend Shared Function jqe(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, Single)) As Single
        Return slot(v)
    End Function
End Class
