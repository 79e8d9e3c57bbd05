''' <summary>Calls of the form (Exception) As String.</summary>
Friend NotInheritable Class ExceptionDetails
    Friend Shared TraceAction As Func(Of Exception, String) = Function(ex) ex.StackTrace

    Friend Shared Function Trace(ex As Exception, slot As Func(Of Exception, String)) As String
        Return slot(ex)
    End Function
End Class
