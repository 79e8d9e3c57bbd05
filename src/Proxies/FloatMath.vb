''' <summary>Calls of the form (GTA.Math.Vector3, Single) As GTA.Math.Vector3.</summary>
Friend NotInheritable Class FloatMath
    ''' <summary>
    ''' Vector3 times Single scales each component: (1, 2, 3) with 2 gives (2, 4, 6), a factor of 0
    ''' gives the zero vector, and -1 reverses the direction.
    ''' </summary>
    Friend Shared ise As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = Function(v, f) v * f
    ''' <summary>
    ''' Every shared field from here on, including the private _Multiply and _Scale, is initialized
    ''' from ise in textual order, so each starts as the same delegate; assigning one afterwards
    ''' does not update the rest.
    ''' </summary>
    Friend Shared Key As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared Multiplication As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared Multiplier As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Private Shared _Multiply As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    ''' <summary>
    ''' This parameterless overload returns the stored delegate itself, not a product; it can share
    ''' the name Multiply with the three-argument function because the parameter lists differ.
    ''' </summary>
    Friend Shared Function Multiply() As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)
        Return _Multiply
    End Function
    Friend Shared MultiplyFn As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared MultiplyHandle As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared MultiplyHandler As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared MultiplyOp As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared MultiplySlot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared MultiplyTarget As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared Op As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Private Shared _Scale As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    ''' <summary>
    ''' Same pattern as Multiply(): outside code can read _Scale through this function but cannot
    ''' reassign it.
    ''' </summary>
    Friend Shared Function Scale() As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)
        Return _Scale
    End Function
    Friend Shared ScaleAccessor As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared ScaleCall As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared ScaleFn As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared ScaleFunc As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared ScaleHandler As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared ScaleOp As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared ScaleProc As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared ScaleSource As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared Slot1 As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared Target As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise
    Friend Shared Token As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3) = ise

    ''' <summary>
    ''' Apply, Invoke, Multiply, Run, Scale and isf all compute slot(v, factor); none of them uses
    ''' ise unless it is passed in.
    ''' </summary>
    Friend Shared Function Apply(v As GTA.Math.Vector3, factor As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v, factor)
    End Function

    Friend Shared Function Invoke(v As GTA.Math.Vector3, factor As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v, factor)
    End Function

    Friend Shared Function Multiply(v As GTA.Math.Vector3, factor As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v, factor)
    End Function

    Friend Shared Function Run(v As GTA.Math.Vector3, factor As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v, factor)
    End Function

    Friend Shared Function Scale(v As GTA.Math.Vector3, factor As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v, factor)
    End Function

    Friend Shared Function isf(v As GTA.Math.Vector3, factor As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v, factor)
    End Function
End Class
