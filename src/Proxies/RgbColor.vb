''' <summary>Calls of the form (Integer, Integer, Integer) As Color: Color.FromArgb(r, g, b).</summary>
Friend NotInheritable Class RgbColor
    Friend Shared FromRgbFunc As Func(Of Integer, Integer, Integer, System.Drawing.Color) = AddressOf System.Drawing.Color.FromArgb

    Friend Shared Function FromRgb(r As Integer, g As Integer, b As Integer, slot As Func(Of Integer, Integer, Integer, System.Drawing.Color)) As System.Drawing.Color
        Return slot(r, g, b)
    End Function
End Class
