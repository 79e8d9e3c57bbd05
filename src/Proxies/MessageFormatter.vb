''' <summary>Calls of the form (String, String, String) As String.</summary>
Friend NotInheritable Class MessageFormatter
    ''' <summary>
    ''' Joins the three strings in order. String.Concat treats Nothing as empty, so ("a", Nothing,
    ''' "c") yields "ac".
    ''' </summary>
    Friend Shared FormatTarget As Func(Of String, String, String, String) = Function(a, b, c) String.Concat(a, b, c)
    ''' <summary>
    ''' The eight aliases below copy FormatTarget's reference during type initialisation, so they
    ''' must stay after it. Replacing one later leaves the others on the original concatenation.
    ''' </summary>
    Friend Shared ifr As Func(Of String, String, String, String) = FormatTarget
    Friend Shared ConcatSlot As Func(Of String, String, String, String) = FormatTarget
    Friend Shared Target01 As Func(Of String, String, String, String) = FormatTarget
    Friend Shared ComposeAction As Func(Of String, String, String, String) = FormatTarget
    Friend Shared Join3Handler As Func(Of String, String, String, String) = FormatTarget
    Friend Shared Handler As Func(Of String, String, String, String) = FormatTarget
    Friend Shared JoinSlot As Func(Of String, String, String, String) = FormatTarget
    Friend Shared ConcatHandler As Func(Of String, String, String, String) = FormatTarget

    ''' <summary>
    ''' Compose, Concat, Format, Join, Join3, Run and ifs are interchangeable, and the result comes
    ''' entirely from the slot. Format applies no composite formatting: Format("{0}", "x", "y",
    ''' Handler) gives "{0}xy".
    ''' </summary>
    Friend Shared Function Compose(a As String, b As String, c As String, slot As Func(Of String, String, String, String)) As String
        Return slot(a, b, c)
    End Function

    Friend Shared Function Concat(a As String, b As String, c As String, slot As Func(Of String, String, String, String)) As String
        Return slot(a, b, c)
    End Function

    Friend Shared Function Format(a As String, b As String, c As String, slot As Func(Of String, String, String, String)) As String
        Return slot(a, b, c)
    End Function

    Friend Shared Function Join(a As String, b As String, c As String, slot As Func(Of String, String, String, String)) As String
        Return slot(a, b, c)
    End Function

    Friend Shared Function Join3(a As String, b As String, c As String, slot As Func(Of String, String, String, String)) As String
        Return slot(a, b, c)
    End Function

    Friend Shared Function Run(a As String, b As String, c As String, slot As Func(Of String, String, String, String)) As String
        Return slot(a, b, c)
    End Function

    Friend Shared Function ifs(a As String, b As String, c As String, slot As Func(Of String, String, String, String)) As String
        Return slot(a, b, c)
    End Function
End Class
