''' <summary>Calls of the form (StateBase, String, String, Boolean) As Boolean: StateBase.GetBool(section, key, default) on the preset's ini.</summary>
Friend NotInheritable Class Holder22
    Friend Shared Holder22Slot01 As Func(Of Object, String, String, Boolean, Boolean) = Function(s As Object, section As String, key As String, defaultValue As Boolean) DirectCast(s, App.PedBehaviorScript.PedContext.StateBase).GetBool(section, key, defaultValue)

    Friend Shared Function Resolve(s As Object, section As String, key As String, defaultValue As Boolean, slot As Func(Of Object, String, String, Boolean, Boolean)) As Boolean
        Return slot(s, section, key, defaultValue)
    End Function
End Class
