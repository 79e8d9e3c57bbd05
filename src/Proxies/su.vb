''' <summary>Calls of the form (Double, Double, Double, Double, System.Drawing.Color).</summary>
Friend NotInheritable Class su
    ''' <summary>
    ''' Passes the four doubles and the color to ScriptHost.DrawRect in the same order.
    ''' </summary>
    Friend Shared jur As Action(Of Double, Double, Double, Double, System.Drawing.Color) = Sub(a, b, c, d, e) Global.Menu.ScriptHost.DrawRect(a, b, c, d, e)

    ''' <summary>
    ''' Forwards all five arguments in order to slot.
    ''' </summary>
    Friend Shared Sub jus(a As Double, b As Double, c As Double, d As Double, e As System.Drawing.Color, slot As Action(Of Double, Double, Double, Double, System.Drawing.Color))
        slot(a, b, c, d, e)
    End Sub
End Class
