''' <summary>Calls of the form (ModEntry, String, ScriptHost) As Object: ModManager.ModEntry.Bind(entry, label, host) - False when the player cancels at the missing-model prompt.</summary>
Friend NotInheritable Class PromptBuilder
    Friend Shared ShowAccessor As Func(Of Object, String, Object, Object) = Function(entry As Object, label As String, host As Object) Menu2.ModManager.ModEntry.Bind(entry, label, host)

    Friend Shared Function Show(entry As Object, label As String, host As Object, slot As Func(Of Object, String, Object, Object)) As Object
        Return slot(entry, label, host)
    End Function
End Class
