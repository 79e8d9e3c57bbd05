''' <summary>Calls of the form (String, Integer) As Boolean.</summary>
Friend NotInheritable Class IntParser2
    ''' <summary>
    ''' Bound to Integer.TryParse, which returns False and sets the result to 0 on bad input instead
    ''' of throwing.
    ''' </summary>
    Friend Shared jqf As TryParseCall = AddressOf Integer.TryParse
    Friend Shared ParseSlot As TryParseCall = jqf

    Friend Shared Function TryParse(a As String, ByRef b As Integer, slot As TryParseCall) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function jqg(a As String, ByRef b As Integer, slot As TryParseCall) As Boolean
        Return slot(a, b)
    End Function

    ''' <summary>
    ''' A custom delegate is needed here because Func cannot declare a ByRef parameter.
    ''' </summary>
    Friend Delegate Function TryParseCall(s As String, ByRef result As Integer) As Boolean
End Class
