''' <summary>Calls of the form (Color, ByRef Color, Double): the overlay colour moves toward a target colour.</summary>
Friend NotInheritable Class ColorHelper
    Friend Delegate Sub LerpColorSlot(target As System.Drawing.Color, ByRef current As System.Drawing.Color, amount As Double)

    Friend Shared Lerp As LerpColorSlot = AddressOf Game.Animation.LerpColor

    Friend Shared Sub LerpColor(target As System.Drawing.Color, ByRef current As System.Drawing.Color, amount As Double, slot As LerpColorSlot)
        slot(target, current, amount)
    End Sub

    Friend Shared Sub LerpColor(target As System.Drawing.Color, ByRef current As System.Drawing.Color, amount As Double)
        Lerp(target, current, amount)
    End Sub
End Class
