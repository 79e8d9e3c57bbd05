''' <summary>Calls of the form (Double) As Vector3: the flat unit direction of a heading in degrees.</summary>
Friend NotInheritable Class GeometryHelper
    ''' <summary>
    ''' AddressOf can name the shared method declared further down; only field initializers depend
    ''' on textual order.
    ''' </summary>
    Friend Shared ConvertProc As Func(Of Double, GTA.Math.Vector3) = AddressOf HeadingToDirection
    ''' <summary>
    ''' These fields, and the private _DirectionFromHeading, copy ConvertProc's reference during
    ''' initialization.
    ''' </summary>
    Friend Shared DirectionCall As Func(Of Double, GTA.Math.Vector3) = ConvertProc
    Private Shared _DirectionFromHeading As Func(Of Double, GTA.Math.Vector3) = ConvertProc
    ''' <summary>
    ''' This parameterless overload returns the stored delegate and sits beside the two-argument
    ''' DirectionFromHeading that applies a slot.
    ''' </summary>
    Friend Shared Function DirectionFromHeading() As Func(Of Double, GTA.Math.Vector3)
        Return _DirectionFromHeading
    End Function
    Friend Shared DirectionOp As Func(Of Double, GTA.Math.Vector3) = ConvertProc
    Friend Shared DirectionSource As Func(Of Double, GTA.Math.Vector3) = ConvertProc
    Friend Shared FromHeadingSlot As Func(Of Double, GTA.Math.Vector3) = ConvertProc
    Friend Shared ShapeSlot As Func(Of Double, GTA.Math.Vector3) = ConvertProc
    Friend Shared Slot1 As Func(Of Double, GTA.Math.Vector3) = ConvertProc
    Friend Shared Target As Func(Of Double, GTA.Math.Vector3) = ConvertProc
    Friend Shared jif As Func(Of Double, GTA.Math.Vector3) = ConvertProc

    ''' <summary>
    ''' Apply, Convert, Direction, DirectionFromHeading, FromHeading, Invoke, ToDirection and jih
    ''' return slot(heading) and ignore ConvertProc unless it is passed.
    ''' </summary>
    Friend Shared Function Apply(heading As Double, slot As Func(Of Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(heading)
    End Function

    Friend Shared Function Convert(heading As Double, slot As Func(Of Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(heading)
    End Function

    Friend Shared Function Direction(heading As Double, slot As Func(Of Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(heading)
    End Function

    Friend Shared Function DirectionFromHeading(heading As Double, slot As Func(Of Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(heading)
    End Function

    Friend Shared Function FromHeading(heading As Double, slot As Func(Of Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(heading)
    End Function

    Friend Shared Function Invoke(heading As Double, slot As Func(Of Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(heading)
    End Function

    Friend Shared Function ToDirection(heading As Double, slot As Func(Of Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(heading)
    End Function

    Friend Shared Function jih(heading As Double, slot As Func(Of Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(heading)
    End Function

    ''' <summary>Heading 0 faces +Y (north) and 90 faces -X (west), as the game counts headings.</summary>
    Friend Shared Function HeadingToDirection(heading As Double) As GTA.Math.Vector3
        ' Degrees to radians: 180 becomes π and 270 becomes 3π/2.
        Dim radians As Double = heading * System.Math.PI / 180.0
        ' X is -sin and Y is cos, with Z held at 0: 180 gives (~0, -1, 0), 270 gives (1, ~0, 0),
        ' and -90 gives the same as 270. Since sin² + cos² = 1 the result has length 1 for any
        ' heading, and values outside 0 to 360 wrap through the trig functions. CSng narrows each
        ' part to Single, so an angle like 180 leaves a tiny nonzero X rather than exactly 0.
        Return New GTA.Math.Vector3(CSng(-System.Math.Sin(radians)), CSng(System.Math.Cos(radians)), 0.0F)
    End Function
End Class
