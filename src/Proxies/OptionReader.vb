''' <summary>Calls of the form (Object, String) As Boolean.</summary>
Friend NotInheritable Class OptionReader
    ''' <summary>
    ''' CStr turns a into text first; Contains is ordinal and case-sensitive, so ("Ped_Grab",
    ''' "grab") gives False.
    ''' </summary>
    Friend Shared Handler As Func(Of Object, String, Boolean) = Function(a, b) CStr(a).Contains(b)
    ''' <summary>
    ''' Unlike Contains, StartsWith and EndsWith with a plain string compare using the current
    ''' culture.
    ''' </summary>
    Friend Shared StartsRule As Func(Of Object, String, Boolean) = Function(a, b) CStr(a).StartsWith(b)
    ' The overlay's link (its address, or the text it carries): opened with the system's handler; a link that cannot be opened answers False.
    Friend Shared irj As Func(Of Object, String, Boolean) = Function(a, b)
                                                                 ' a is not used.
                                                                 Try
                                                                     ' True needs a Process object back; Start returns
                                                                     ' Nothing when the handler reuses a running process,
                                                                     ' so a link that did open can still answer False.
                                                                     Return System.Diagnostics.Process.Start(b) IsNot Nothing
                                                                 Catch
                                                                     ' The untyped Catch takes any exception from Start,
                                                                     ' such as a missing file or no registered handler.
                                                                     Return False
                                                                 End Try
                                                             End Function
    Friend Shared irh As Func(Of Object, String, Boolean) = Function(a, b) CStr(a).EndsWith(b)
    ''' <summary>
    ''' irl requires a to be a GTA.Entity, unlike the text rules, and asks whether it has the named
    ''' bone.
    ''' </summary>
    Friend Shared irl As Func(Of Object, String, Boolean) = Function(a, b) CType(a, GTA.Entity).HasBone(b)
    ''' <summary>
    ''' ReadHandler copies irj, so reading through it launches the link; TextTarget, ContainsRule,
    ''' iri and MatchSlot copy Handler and test Contains.
    ''' </summary>
    Friend Shared ReadHandler As Func(Of Object, String, Boolean) = irj
    Friend Shared TextTarget As Func(Of Object, String, Boolean) = Handler
    Friend Shared ContainsRule As Func(Of Object, String, Boolean) = Handler
    Friend Shared iri As Func(Of Object, String, Boolean) = Handler
    Friend Shared MatchSlot As Func(Of Object, String, Boolean) = Handler

    ''' <summary>
    ''' Check, Confirm, Matches, Read, Test and irm all return slot(a, b), so a Read can launch a
    ''' link, and a Check can test a substring, depending only on the slot given.
    ''' </summary>
    Friend Shared Function Check(a As Object, b As String, slot As Func(Of Object, String, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Confirm(a As Object, b As String, slot As Func(Of Object, String, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Matches(a As Object, b As String, slot As Func(Of Object, String, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Read(a As Object, b As String, slot As Func(Of Object, String, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Test(a As Object, b As String, slot As Func(Of Object, String, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function irm(a As Object, b As String, slot As Func(Of Object, String, Boolean)) As Boolean
        Return slot(a, b)
    End Function
End Class
