''' <summary>Calls of the form (Exception) As String: Exception.Message.</summary>
Friend NotInheritable Class ErrorText
    Friend Shared Target01 As Func(Of Exception, String) = Function(ex) ex.Message

    Friend Shared Function Run(ex As Exception, slot As Func(Of Exception, String)) As String
        Return slot(ex)
    End Function
End Class
