''' <summary>Calls of the form (GTA.Math.Vector3) As Single.</summary>
Friend NotInheritable Class DirectionMath
    ''' <summary>
    ''' Private backing delegate that calls Vector3.ToHeading. The six Friend fields below copy it
    ''' when the class initializes.
    ''' </summary>
    Private Shared _Heading As Func(Of GTA.Math.Vector3, Single) = Function(v) v.ToHeading()
    ''' <summary>
    ''' This parameterless overload returns the delegate itself, not a heading; callers invoke the
    ''' result or pass it as a slot.
    ''' </summary>
    Friend Shared Function Heading() As Func(Of GTA.Math.Vector3, Single)
        Return _Heading
    End Function
    Friend Shared HeadingAccessor As Func(Of GTA.Math.Vector3, Single) = _Heading
    Friend Shared HeadingHandler As Func(Of GTA.Math.Vector3, Single) = _Heading
    Friend Shared HeadingOp As Func(Of GTA.Math.Vector3, Single) = _Heading
    Friend Shared ToHeadingFn As Func(Of GTA.Math.Vector3, Single) = _Heading
    Friend Shared ToHeadingTarget As Func(Of GTA.Math.Vector3, Single) = _Heading
    Friend Shared iyg As Func(Of GTA.Math.Vector3, Single) = _Heading

    ''' <summary>
    ''' Heading, Invoke, ToHeading and iyh each return slot(v) unchanged.
    ''' </summary>
    Friend Shared Function Heading(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, Single)) As Single
        Return slot(v)
    End Function

    Friend Shared Function Invoke(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, Single)) As Single
        Return slot(v)
    End Function

    Friend Shared Function ToHeading(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, Single)) As Single
        Return slot(v)
    End Function

    Friend Shared Function iyh(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, Single)) As Single
        Return slot(v)
    End Function

    ''' <summary>
    ''' This is the only method that reads a field when it runs. It uses ToHeadingFn, so assigning a
    ''' new delegate to ToHeadingFn changes its result while _Heading and the other copies stay as
    ''' they were.
    ''' </summary>
    Friend Shared Function DirectionToHeading(v As GTA.Math.Vector3) As Single
        Return ToHeadingFn(v)
    End Function
End Class
