''' <summary>Calls of the form (Integer, Double, Double, Double): the colour of a looped particle effect.</summary>
Friend NotInheritable Class ParticleRenderer
    Friend Shared jfj As Action(Of Integer, Double, Double, Double) = AddressOf Game.Animation.SetEffectColour

    Friend Shared Sub jfk(handle As Integer, r As Double, g As Double, b As Double, slot As Action(Of Integer, Double, Double, Double))
        slot(handle, r, g, b)
    End Sub

    Friend Shared Sub SetColour(handle As Integer, r As Double, g As Double, b As Double)
        jfj(handle, r, g, b)
    End Sub
End Class
