''' <summary>Calls of the form (String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer) As Object.</summary>
Friend NotInheritable Class Logger
    ''' <summary>
    ''' Passes all ten values in order to ScriptHost.ShowMessageBox and returns its Object result
    ''' unchanged; the call goes to a message box, not to any log.
    ''' </summary>
    Friend Shared WriteTarget As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object) = Function(a, b, c, d, e, f, g, h, i, j) Global.Menu.ScriptHost.ShowMessageBox(a, b, c, d, e, f, g, h, i, j)
    ''' <summary>
    ''' The six fields that follow each copy WriteTarget during shared initialization, in
    ''' declaration order; assigning WriteTarget later leaves them holding the original delegate.
    ''' </summary>
    Friend Shared iud As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object) = WriteTarget
    Friend Shared WriteEntry As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object) = WriteTarget
    Friend Shared PromptAction As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object) = WriteTarget
    Friend Shared PromptHandler As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object) = WriteTarget
    Friend Shared Handler As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object) = WriteTarget
    Friend Shared WriteHandler As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object) = WriteTarget

    ''' <summary>
    ''' Prompt, Show, Write and iue have identical bodies: they pass the ten arguments to the slot
    ''' by position, so the order must match the slot's parameters, with f as the only Double.
    ''' </summary>
    Friend Shared Function Prompt(a As String, b As String, c As Boolean, d As String, e As Boolean, f As Double, g As Integer, h As Integer, i As String, j As Integer, slot As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object)) As Object
        Return slot(a, b, c, d, e, f, g, h, i, j)
    End Function

    Friend Shared Function Show(a As String, b As String, c As Boolean, d As String, e As Boolean, f As Double, g As Integer, h As Integer, i As String, j As Integer, slot As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object)) As Object
        Return slot(a, b, c, d, e, f, g, h, i, j)
    End Function

    ''' <summary>
    ''' Write returns the slot's result as Object, so a caller that needs a typed value must convert
    ''' it itself.
    ''' </summary>
    Friend Shared Function Write(a As String, b As String, c As Boolean, d As String, e As Boolean, f As Double, g As Integer, h As Integer, i As String, j As Integer, slot As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object)) As Object
        Return slot(a, b, c, d, e, f, g, h, i, j)
    End Function

    Friend Shared Function iue(a As String, b As String, c As Boolean, d As String, e As Boolean, f As Double, g As Integer, h As Integer, i As String, j As Integer, slot As Func(Of String, String, Boolean, String, Boolean, Double, Integer, Integer, String, Integer, Object)) As Object
        Return slot(a, b, c, d, e, f, g, h, i, j)
    End Function
End Class
