''' <summary>Calls of the form (String) As Integer.</summary>
Friend NotInheritable Class IntParser
    ''' <summary>
    ''' CInt parses the string as a number and rounds fractions to the nearest even integer, so
    ''' "2.5" gives 2; text that is not a number throws InvalidCastException.
    ''' </summary>
    Friend Shared ParseTarget As Func(Of String, Integer) = Function(a) CInt(a)
    Friend Shared iho As Func(Of String, Integer) = ParseTarget
    Friend Shared ihp As Func(Of String, Integer) = ParseTarget
    Friend Shared ihn As Func(Of String, Integer) = ParseTarget

    Friend Shared Function Parse(a As String, slot As Func(Of String, Integer)) As Integer
        Return slot(a)
    End Function

    Friend Shared Function ihq(a As String, slot As Func(Of String, Integer)) As Integer
        Return slot(a)
    End Function
End Class
