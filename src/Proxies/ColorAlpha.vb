''' <summary>Calls of the form (Integer, Color) As Color.</summary>
Friend NotInheritable Class ColorAlpha
    ''' <summary>
    ''' FromArgb keeps the RGB of c and replaces only its alpha. An alpha outside 0 to 255 throws
    ''' ArgumentException, and 128 with Red gives half-transparent red.
    ''' </summary>
    Friend Shared Builder As Func(Of Integer, System.Drawing.Color, System.Drawing.Color) = Function(a, c) System.Drawing.Color.FromArgb(a, c)

    Friend Shared Function WithAlpha(alpha As Integer, color As System.Drawing.Color, slot As Func(Of Integer, System.Drawing.Color, System.Drawing.Color)) As System.Drawing.Color
        Return slot(alpha, color)
    End Function
End Class
