''' <summary>Calls of the form (System.Drawing.Color) As Byte.</summary>
Friend NotInheritable Class rd
    ''' <summary>
    ''' These four fields each read one channel. FromArgb(128, 10, 20, 30) gives R 10, G 20, B 30
    ''' and A 128.
    ''' </summary>
    Friend Shared jqy As Func(Of System.Drawing.Color, Byte) = Function(a) a.R
    Friend Shared jqz As Func(Of System.Drawing.Color, Byte) = Function(a) a.G
    Friend Shared jra As Func(Of System.Drawing.Color, Byte) = Function(a) a.B
    Friend Shared jrb As Func(Of System.Drawing.Color, Byte) = Function(a) a.A

    ''' <summary>
    ''' Returns whichever channel the chosen slot reads.
    ''' </summary>
    Friend Shared Function jrc(a As System.Drawing.Color, slot As Func(Of System.Drawing.Color, Byte)) As Byte
        Return slot(a)
    End Function
End Class
