''' <summary>Calls of the form (ModManager, Keys) As ModEntry: the preset bound to a hot key.</summary>
Friend NotInheritable Class EntryLookup
    Friend Shared FindRoute As Func(Of Object, System.Windows.Forms.Keys, Menu2.ModManager.ModEntry) = Function(m, k) DirectCast(m, Menu2.ModManager).FindByKey(k)

    Friend Shared Function Find(manager As Object, key As System.Windows.Forms.Keys, slot As Func(Of Object, System.Windows.Forms.Keys, Menu2.ModManager.ModEntry)) As Menu2.ModManager.ModEntry
        Return slot(manager, key)
    End Function
End Class
