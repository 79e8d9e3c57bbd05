''' <summary>Calls of the form (String) As String.</summary>
Friend NotInheritable Class PathHelper
    ''' <summary>
    ''' Path.GetFileName keeps what follows the last directory separator: "C:\mods\a.ini" gives
    ''' "a.ini", a path ending in a separator gives an empty string, and Nothing gives Nothing.
    ''' </summary>
    Friend Shared KeyTarget As Func(Of String, String) = Function(a) IO.Path.GetFileName(a)
    Friend Shared jrm As Func(Of String, String) = KeyTarget
    Friend Shared ResolveSlot As Func(Of String, String) = KeyTarget
    Friend Shared ResolveTarget As Func(Of String, String) = KeyTarget

    ''' <summary>
    ''' Resolve and jro both run the passed slot, not KeyTarget.
    ''' </summary>
    Friend Shared Function Resolve(a As String, slot As Func(Of String, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function jro(a As String, slot As Func(Of String, String)) As String
        Return slot(a)
    End Function
End Class
