''' <summary>Calls of the form (Object, Double, Double, System.Drawing.Color, Boolean, Boolean, Double, Short, Boolean, Short).</summary>
Friend NotInheritable Class sv
    Friend Shared jut As Action(Of Object, Double, Double, System.Drawing.Color, Boolean, Boolean, Double, Short, Boolean, Short) = Sub(a, b, c, d, e, f, g, h, i, j) Global.Menu.ScriptHost.DrawWrappedText(a, b, c, d, e, f, g, h, i, j)

    Friend Shared Sub juu(a As Object, b As Double, c As Double, d As System.Drawing.Color, e As Boolean, f As Boolean, g As Double, h As Short, i As Boolean, j As Short, slot As Action(Of Object, Double, Double, System.Drawing.Color, Boolean, Boolean, Double, Short, Boolean, Short))
        slot(a, b, c, d, e, f, g, h, i, j)
    End Sub
End Class
