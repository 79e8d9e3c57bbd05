''' <summary>Calls of the form (Integer, Integer, Integer, Integer) As System.Drawing.Color.</summary>
Friend NotInheritable Class ColorBuilder
    ''' <summary>
    ''' The arguments map to alpha, red, green and blue in that order. Each must lie in 0 to 255 or
    ''' FromArgb throws ArgumentException; for example, (255, 0, 128, 0) gives opaque green at level
    ''' 128.
    ''' </summary>
    Friend Shared ijs As Func(Of Integer, Integer, Integer, Integer, System.Drawing.Color) = Function(a, b, c, d) System.Drawing.Color.FromArgb(a, b, c, d)
    ''' <summary>
    ''' These four aliases copy ijs's delegate at initialisation, which relies on ijs being declared
    ''' first.
    ''' </summary>
    Friend Shared FromArgbFunc As Func(Of Integer, Integer, Integer, Integer, System.Drawing.Color) = ijs
    Friend Shared Builder As Func(Of Integer, Integer, Integer, Integer, System.Drawing.Color) = ijs
    Friend Shared Handler As Func(Of Integer, Integer, Integer, Integer, System.Drawing.Color) = ijs
    Friend Shared FromArgbHandler As Func(Of Integer, Integer, Integer, Integer, System.Drawing.Color) = ijs

    ''' <summary>
    ''' FromArgb, Invoke and ijt are interchangeable: each passes the four integers to slot in the
    ''' same order.
    ''' </summary>
    Friend Shared Function FromArgb(a As Integer, b As Integer, c As Integer, d As Integer, slot As Func(Of Integer, Integer, Integer, Integer, System.Drawing.Color)) As System.Drawing.Color
        Return slot(a, b, c, d)
    End Function

    Friend Shared Function Invoke(a As Integer, b As Integer, c As Integer, d As Integer, slot As Func(Of Integer, Integer, Integer, Integer, System.Drawing.Color)) As System.Drawing.Color
        Return slot(a, b, c, d)
    End Function

    Friend Shared Function ijt(a As Integer, b As Integer, c As Integer, d As Integer, slot As Func(Of Integer, Integer, Integer, Integer, System.Drawing.Color)) As System.Drawing.Color
        Return slot(a, b, c, d)
    End Function
End Class
