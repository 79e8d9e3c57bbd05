''' <summary>Calls of the form (String): Directory.CreateDirectory(String).</summary>
Friend NotInheritable Class DirectoryTools
    ''' <summary>
    ''' CreateDirectory also creates any missing parent folders and does nothing if the folder
    ''' already exists.
    ''' </summary>
    Friend Shared jnj As Action(Of String) = Sub(p As String) System.IO.Directory.CreateDirectory(p)

    Friend Shared Sub jnk(p As String, slot As Action(Of String))
        slot(p)
    End Sub
End Class
