''' <summary>Calls of the form (Boolean, Boolean) As Vector3: a random unit direction; VectorRandom is another name of this class.</summary>
Friend NotInheritable Class RandomVector
    Friend Shared ixj As Func(Of Boolean, Boolean, GTA.Math.Vector3) = AddressOf RandomDirection

    Friend Shared Function ixk(flat As Boolean, upOnly As Boolean, slot As Func(Of Boolean, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(flat, upOnly)
    End Function

    Private Shared ReadOnly Generator As New Random()

    ''' <summary>flat keeps Z at 0; upOnly keeps Z at 0 or above.</summary>
    Private Shared Function RandomDirection(flat As Boolean, upOnly As Boolean) As GTA.Math.Vector3
        Dim x As Double = Generator.NextDouble() * 2.0 - 1.0
        Dim y As Double = Generator.NextDouble() * 2.0 - 1.0
        Dim z As Double = 0.0
        If Not flat Then z = Generator.NextDouble() * 2.0 - 1.0
        If upOnly Then z = System.Math.Abs(z)
        Dim length As Double = System.Math.Sqrt(x * x + y * y + z * z)
        If length < 0.0001 Then Return New GTA.Math.Vector3(0.0F, 1.0F, 0.0F)
        Return New GTA.Math.Vector3(CSng(x / length), CSng(y / length), CSng(z / length))
    End Function
End Class
