''' <summary>Calls of the form (Integer, Integer, Integer) As Color.</summary>
Friend NotInheritable Class yg
    Friend Shared klz As Func(Of Integer, Integer, Integer, System.Drawing.Color) = Function(r, g, b) System.Drawing.Color.FromArgb(r, g, b)

    Friend Shared Function kma(r As Integer, g As Integer, b As Integer, slot As Func(Of Integer, Integer, Integer, System.Drawing.Color)) As System.Drawing.Color
        Return slot(r, g, b)
    End Function
End Class
