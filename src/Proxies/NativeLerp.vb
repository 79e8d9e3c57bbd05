''' <summary>Calls of the form (Vector3, Double) As Vector3: the rotation (pitch, roll, yaw in degrees) that faces a direction.</summary>
Friend NotInheritable Class NativeLerp
    ''' <summary>
    ''' Holds DirectionToRotation as a delegate. Because it is Private, other code reads it through
    ''' the Apply() function, and the public fields below copy it.
    ''' </summary>
    Private Shared _Apply As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = AddressOf DirectionToRotation
    ''' <summary>
    ''' This parameterless Apply returns the delegate itself; the three-parameter Apply further down
    ''' is a separate overload that calls a slot.
    ''' </summary>
    Friend Shared Function Apply() As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3)
        Return _Apply
    End Function
    ''' <summary>
    ''' These fourteen fields are initialised in textual order after _Apply, so they get its value;
    ''' moved above _Apply, they would be Nothing.
    ''' </summary>
    Friend Shared ApplyCall As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared ApplyHandler As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared ApplyProc As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared ApplySlot As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared BlendCall As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared Combine As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared ComputeOp As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared Op As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared Scale As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared Slot1 As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared Target As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared Transform As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared WithHeight As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply
    Friend Shared jxl As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3) = _Apply

    ''' <summary>
    ''' Apply, Blend, Compute, Invoke, Run and jxm all return slot(direction, roll); none of them
    ''' interpolates or scales, and with the default slots the result is DirectionToRotation's.
    ''' </summary>
    Friend Shared Function Apply(direction As GTA.Math.Vector3, roll As Double, slot As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(direction, roll)
    End Function

    Friend Shared Function Blend(direction As GTA.Math.Vector3, roll As Double, slot As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(direction, roll)
    End Function

    Friend Shared Function Compute(direction As GTA.Math.Vector3, roll As Double, slot As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(direction, roll)
    End Function

    Friend Shared Function Invoke(direction As GTA.Math.Vector3, roll As Double, slot As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(direction, roll)
    End Function

    Friend Shared Function Run(direction As GTA.Math.Vector3, roll As Double, slot As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(direction, roll)
    End Function

    Friend Shared Function jxm(direction As GTA.Math.Vector3, roll As Double, slot As Func(Of GTA.Math.Vector3, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(direction, roll)
    End Function

    ''' <summary>
    ''' Packs pitch into X, the roll argument unchanged into Y and yaw into Z, all in degrees; the
    ''' direction need not be unit length, because Atan2 works from ratios.
    ''' </summary>
    Friend Shared Function DirectionToRotation(direction As GTA.Math.Vector3, roll As Double) As GTA.Math.Vector3
        ' flat is the length of the horizontal part of the direction; X and Y are widened to
        ' Double before they are squared.
        Dim flat As Double = System.Math.Sqrt(CDbl(direction.X) * direction.X + CDbl(direction.Y) * direction.Y)
        ' Pitch is the elevation from the horizontal, from -90 to 90: (0, 1, 1) gives flat 1 and
        ' Atan2(1, 1) = 45 degrees. A zero vector gives Atan2(0, 0) = 0, so pitch and yaw are both
        ' 0.
        Dim pitch As Double = System.Math.Atan2(direction.Z, flat) * 180.0 / System.Math.PI
        ' Atan2(X, Y) measures the heading from +Y towards +X, and the minus sign reverses it: (0,
        ' 1, 0) gives yaw 0, and (1, 0, 0) gives Atan2(1, 0) = 90, so yaw is -90; the range is
        ' -180 to 180.
        Dim yaw As Double = -System.Math.Atan2(direction.X, direction.Y) * 180.0 / System.Math.PI
        Return New GTA.Math.Vector3(CSng(pitch), CSng(roll), CSng(yaw))
    End Function

    ''' <summary>The direction turned by angle degrees about the Z axis (PBS.20's beam: "a rotated direction of (0,1,0)" stays a direction).</summary>
    Friend Shared Function Rotate(direction As GTA.Math.Vector3, angle As Double) As GTA.Math.Vector3
        ' Cos and Sin take radians.
        Dim r As Double = angle * System.Math.PI / 180.0
        ' A 2D rotation of X and Y, counter-clockwise seen from +Z, that keeps Z and the length:
        ' (0, 1, 0) turned by 90 gives X = 0·0 - 1·1 = -1 and Y = 0·1 + 1·0 = 0, up to rounding.
        ' DirectionToRotation then gives that result yaw 90, so turning by an angle raises the yaw
        ' by the same angle.
        Return New GTA.Math.Vector3(CSng(direction.X * System.Math.Cos(r) - direction.Y * System.Math.Sin(r)), CSng(direction.X * System.Math.Sin(r) + direction.Y * System.Math.Cos(r)), direction.Z)
    End Function
End Class
