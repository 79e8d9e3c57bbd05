''' <summary>Calls of the form (Incidents) As String: the ini keys of a registration, the reply prefixes and the page the overlay opens.</summary>
Friend NotInheritable Class ResourceLookup
    ''' <summary>
    ''' Each lambda here casts its argument to Incidents and calls one of its text methods, so any
    ''' other object raises InvalidCastException; the field names do not match the methods they
    ''' call, so choose a field by the method in its lambda.
    ''' </summary>
    Friend Shared SlotKey As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).LoadText()
    Friend Shared StampKey As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).LoadName()
    Friend Shared PathKey As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).LoadHeader()
    Friend Shared FirstPrefix As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).ReadStatusText()
    Friend Shared SecondPrefix As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).GetBleedPercentText()
    Friend Shared ljk As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).BuildBoneKey()

    ''' <summary>
    ''' GetValue and ljt both return slot(o) unchanged, with no caching between calls.
    ''' </summary>
    Friend Shared Function GetValue(o As Object, slot As Func(Of Object, String)) As String
        Return slot(o)
    End Function

    Friend Shared Function ljt(o As Object, slot As Func(Of Object, String)) As String
        Return slot(o)
    End Function
End Class
