''' <summary>Calls of the form (DirectoryInfo, String) As FileInfo(): DirectoryInfo.GetFiles(searchPattern).</summary>
Friend NotInheritable Class Holder14
    ''' <summary>
    ''' GetFiles(pattern) searches only the folder itself, not its subfolders, and returns an empty
    ''' array when nothing matches.
    ''' </summary>
    Friend Shared Holder14Slot01 As Func(Of IO.DirectoryInfo, String, IO.FileInfo()) = Function(folder As IO.DirectoryInfo, pattern As String) folder.GetFiles(pattern)

    ''' <summary>
    ''' Fetch passes folder and pattern straight to the given slot and returns its array unchanged.
    ''' </summary>
    Friend Shared Function Fetch(folder As IO.DirectoryInfo, pattern As String, slot As Func(Of IO.DirectoryInfo, String, IO.FileInfo())) As IO.FileInfo()
        Return slot(folder, pattern)
    End Function
End Class
