''' <summary>Calls of the form (ModEntry, String, ScriptHost) As Object: the same prompt for a preset that PromptBuilder shows.</summary>
Friend NotInheritable Class EntryMatcher
    Friend Shared ByName As Func(Of Object, String, Object, Object) = Function(entry As Object, header As String, host As Object) PromptBuilder.Show(entry, header, host, PromptBuilder.ShowAccessor)

    Friend Shared Function Match(entry As Object, header As String, host As Object, slot As Func(Of Object, String, Object, Object)) As Object
        Return slot(entry, header, host)
    End Function
End Class
