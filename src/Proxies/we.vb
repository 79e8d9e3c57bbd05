''' <summary>Calls of the form (String, Double) As Boolean.</summary>
Friend NotInheritable Class we
    Friend Shared kev As TryParseCall = AddressOf Double.TryParse

    Friend Shared Function kew(a As String, ByRef b As Double, slot As TryParseCall) As Boolean
        Return slot(a, b)
    End Function

    Friend Delegate Function TryParseCall(s As String, ByRef result As Double) As Boolean
End Class
