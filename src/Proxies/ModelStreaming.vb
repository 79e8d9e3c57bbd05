''' <summary>Calls of the form (Model, Integer) As Boolean: Model.Request(timeout).</summary>
Friend NotInheritable Class ModelStreaming
    Friend Shared ihr As Func(Of GTA.Model, Integer, Boolean) = Function(m As GTA.Model, t As Integer) m.Request(t)

    Friend Shared Function ihs(m As GTA.Model, timeout As Integer, slot As Func(Of GTA.Model, Integer, Boolean)) As Boolean
        Return slot(m, timeout)
    End Function
End Class
