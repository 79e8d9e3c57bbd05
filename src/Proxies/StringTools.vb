''' <summary>Calls of the form (String, Char()) As String(): String.Split(Char()).</summary>
Friend NotInheritable Class StringTools
    ''' <summary>
    ''' String.Split keeps empty entries: "a,,b" split on {","c} gives {"a", "", "b"}. An empty or
    ''' Nothing separator array splits on whitespace.
    ''' </summary>
    Friend Shared SplitSlot As Func(Of String, Char(), String()) = Function(s As String, c As Char()) s.Split(c)
    Friend Shared SplitTarget As Func(Of String, Char(), String()) = SplitSlot

    ''' <summary>
    ''' Split and SplitBy are identical forwarders; SplitTarget copies SplitSlot.
    ''' </summary>
    Friend Shared Function Split(s As String, separators As Char(), slot As Func(Of String, Char(), String())) As String()
        Return slot(s, separators)
    End Function

    Friend Shared Function SplitBy(s As String, separators As Char(), slot As Func(Of String, Char(), String())) As String()
        Return slot(s, separators)
    End Function
End Class
