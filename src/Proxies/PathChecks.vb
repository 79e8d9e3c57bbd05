''' <summary>Calls of the form (String) As Boolean.</summary>
Friend NotInheritable Class PathChecks
    ''' <summary>
    ''' File.Exists returns False rather than throwing for Nothing, empty or malformed paths, and
    ''' also False for a directory path.
    ''' </summary>
    Friend Shared ipx As Func(Of String, Boolean) = Function(a) IO.File.Exists(a)
    Friend Shared ipy As Func(Of String, Boolean) = Function(a) IO.Directory.Exists(a)
    ''' <summary>
    ''' IsNumeric tests whether the string parses as a number, so "12.5" gives True and "abc" gives
    ''' False.
    ''' </summary>
    Friend Shared iqf As Func(Of String, Boolean) = Function(a) IsNumeric(a)
    ''' <summary>
    ''' CheckCall and CheckSlot both start as the file test, not the directory or numeric one.
    ''' </summary>
    Friend Shared CheckCall As Func(Of String, Boolean) = ipx
    Friend Shared CheckSlot As Func(Of String, Boolean) = ipx

    Friend Shared Function Check(a As String, slot As Func(Of String, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As String, slot As Func(Of String, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function iqg(a As String, slot As Func(Of String, Boolean)) As Boolean
        Return slot(a)
    End Function
End Class
