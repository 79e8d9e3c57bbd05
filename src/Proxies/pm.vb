''' <summary>Calls of the form (System.Drawing.Color, System.Drawing.Color) As Boolean.</summary>
Friend NotInheritable Class pm
    ''' <summary>
    ''' Color's = compares name and state as well as ARGB, so Color.Red equals Color.FromArgb(255,
    ''' 0, 0) is False.
    ''' </summary>
    Friend Shared jmd As Func(Of System.Drawing.Color, System.Drawing.Color, Boolean) = Function(a, b) a = b

    ''' <summary>
    ''' Returns the slot's comparison.
    ''' </summary>
    Friend Shared Function jme(a As System.Drawing.Color, b As System.Drawing.Color, slot As Func(Of System.Drawing.Color, System.Drawing.Color, Boolean)) As Boolean
        Return slot(a, b)
    End Function
End Class
