''' <summary>Calls of the form (ModManager, String) As ModEntry: a preset found by its name.</summary>
Friend NotInheritable Class ConfigReader2
    Friend Shared Reader As Func(Of Menu2.ModManager, String, Menu2.ModManager.ModEntry) = Function(m, name) m.FindByName(name)

    Friend Shared Function Read(m As Menu2.ModManager, name As String, slot As Func(Of Menu2.ModManager, String, Menu2.ModManager.ModEntry)) As Menu2.ModManager.ModEntry
        Return slot(m, name)
    End Function
End Class
