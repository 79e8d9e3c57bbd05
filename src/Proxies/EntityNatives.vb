''' <summary>Calls of the form (Entity2, String, String, String) As Element: a settings table's variable by name, category and display name.</summary>
Friend NotInheritable Class EntityNatives
    ''' <summary>
    ''' Casts the table to Entity2 and returns FindVariable for name, category and displayName in
    ''' that order. DefaultTarget and FindTarget copy this delegate at type initialization, so a
    ''' later reassignment of ikt does not reach them.
    ''' </summary>
    Friend Shared ikt As Func(Of Object, String, String, String, PedTracking.PedSystem.Entity2.Element) = Function(table As Object, name As String, category As String, displayName As String) DirectCast(table, PedTracking.PedSystem.Entity2).FindVariable(name, category, displayName)
    Friend Shared DefaultTarget As Func(Of Object, String, String, String, PedTracking.PedSystem.Entity2.Element) = ikt
    Friend Shared FindTarget As Func(Of Object, String, String, String, PedTracking.PedSystem.Entity2.Element) = ikt

    ''' <summary>
    ''' ikv, GetItem and Find are the same pass-through and keep the argument order, so a custom
    ''' slot must take name, category and displayName in that order.
    ''' </summary>
    Friend Shared Function ikv(table As Object, name As String, category As String, displayName As String, slot As Func(Of Object, String, String, String, PedTracking.PedSystem.Entity2.Element)) As PedTracking.PedSystem.Entity2.Element
        Return slot(table, name, category, displayName)
    End Function

    Friend Shared Function GetItem(table As Object, name As String, category As String, displayName As String, slot As Func(Of Object, String, String, String, PedTracking.PedSystem.Entity2.Element)) As PedTracking.PedSystem.Entity2.Element
        Return slot(table, name, category, displayName)
    End Function

    Friend Shared Function Find(table As Object, name As String, category As String, displayName As String, slot As Func(Of Object, String, String, String, PedTracking.PedSystem.Entity2.Element)) As PedTracking.PedSystem.Entity2.Element
        Return slot(table, name, category, displayName)
    End Function
End Class
