''' <summary>Calls of the form (Object) As String.</summary>
Friend NotInheritable Class Localizer
    ''' <summary>
    ''' Each slot casts its argument to Incidents, calls one Load method and converts the result
    ''' with CStr; an argument of another type throws InvalidCastException.
    ''' </summary>
    Friend Shared IniPath As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadPath())
    Friend Shared SectionName As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadCaption())
    Friend Shared FlagKey As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadNotes())
    Friend Shared NoticeText As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadDescription())
    Friend Shared WaitText As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadSummary())
    ''' <summary>
    ''' Each slot returns the text of the Load method in its own body, whatever its field name
    ''' suggests.
    ''' </summary>
    Friend Shared lhd As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadName())
    Friend Shared lhe As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadText())
    Friend Shared lhn As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadFooter())
    Friend Shared lhg As Func(Of Object, String) = Function(a) CStr(DirectCast(a, Global.Menu.ScriptHost.Incidents).LoadHeader())
    ''' <summary>
    ''' lhh and lht copy SectionName and FlagKey, which are already initialized above, so they
    ''' return the caption and the notes.
    ''' </summary>
    Friend Shared lhh As Func(Of Object, String) = SectionName
    Friend Shared lht As Func(Of Object, String) = FlagKey

    ''' <summary>
    ''' GetText and lhx are the same forwarder; the text returned depends only on the slot that is
    ''' passed.
    ''' </summary>
    Friend Shared Function GetText(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function lhx(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function
End Class
