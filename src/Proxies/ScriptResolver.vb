''' <summary>Calls of the form (Object) As String.</summary>
Friend NotInheritable Class ScriptResolver
    ''' <summary>
    ''' Each of these lambdas casts to Incidents, calls one reader on it and passes the result
    ''' through CStr. Handing one an object of another type throws InvalidCastException.
    ''' </summary>
    Friend Shared NameTarget As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadValue())
    Friend Shared RefreshTarget As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).ReadReply())
    Friend Shared kyu As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadPath())
    Friend Shared kyv As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).GetBleedPercentText())
    Friend Shared kyw As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).ReadStatusText())
    Friend Shared kyx As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadName())
    Friend Shared kyy As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadDescription())
    Friend Shared kyz As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).BuildBoneKey())
    ''' <summary>
    ''' CurrentTarget, kys and kyt copy delegates declared above them. Declaration order matters,
    ''' because each copy takes the source's value at initialization and ignores any later change to
    ''' it.
    ''' </summary>
    Friend Shared CurrentTarget As Func(Of Object, String) = RefreshTarget
    Friend Shared kys As Func(Of Object, String) = NameTarget
    Friend Shared kyt As Func(Of Object, String) = RefreshTarget

    ''' <summary>
    ''' GetText, Resolve and kza are interchangeable; the slot alone decides which Incidents reader
    ''' runs.
    ''' </summary>
    Friend Shared Function GetText(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function Resolve(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function kza(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function
End Class
