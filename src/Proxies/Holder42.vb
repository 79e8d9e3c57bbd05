''' <summary>Calls of the form (Element) As IniFile: the ini file a settings variable is kept in (Element.ResolveHandle).</summary>
Friend NotInheritable Class Holder42
    Friend Shared Holder42Slot01 As Func(Of PedTracking.PedSystem.Entity2.Element, IniStorage.IniFile) = Function(element As PedTracking.PedSystem.Entity2.Element) element.ResolveHandle()

    Friend Shared Function Invoke(element As PedTracking.PedSystem.Entity2.Element, slot As Func(Of PedTracking.PedSystem.Entity2.Element, IniStorage.IniFile)) As IniStorage.IniFile
        Return slot(element)
    End Function
End Class
