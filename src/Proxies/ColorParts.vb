''' <summary>Calls of the form (Color) As Byte: one component of a colour.</summary>
Friend NotInheritable Class ColorParts
    Friend Shared Red As Func(Of System.Drawing.Color, Byte) = Function(c As System.Drawing.Color) c.R
    Friend Shared Green As Func(Of System.Drawing.Color, Byte) = Function(c As System.Drawing.Color) c.G
    Friend Shared Blue As Func(Of System.Drawing.Color, Byte) = Function(c As System.Drawing.Color) c.B

    Friend Shared Function GetComponent(c As System.Drawing.Color, slot As Func(Of System.Drawing.Color, Byte)) As Byte
        Return slot(c)
    End Function
End Class
