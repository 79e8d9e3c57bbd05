''' <summary>Calls of the form (DirectoryInfo, String, SearchOption) As FileInfo(): DirectoryInfo.GetFiles(pattern, option).</summary>
Friend NotInheritable Class DirectorySearch
    ''' <summary>
    ''' With SearchOption.AllDirectories, GetFiles also searches subfolders. A missing directory
    ''' raises DirectoryNotFoundException, and this lambda does not catch it.
    ''' </summary>
    Friend Shared idy As Func(Of System.IO.DirectoryInfo, String, System.IO.SearchOption, System.IO.FileInfo()) = Function(d As System.IO.DirectoryInfo, p As String, o As System.IO.SearchOption) d.GetFiles(p, o)
    Friend Shared Finder As Func(Of System.IO.DirectoryInfo, String, System.IO.SearchOption, System.IO.FileInfo()) = idy

    ''' <summary>
    ''' Find and idz are the same forwarder. The pattern uses GetFiles wildcards, for example
    ''' "*.ini".
    ''' </summary>
    Friend Shared Function Find(d As System.IO.DirectoryInfo, pattern As String, o As System.IO.SearchOption, slot As Func(Of System.IO.DirectoryInfo, String, System.IO.SearchOption, System.IO.FileInfo())) As System.IO.FileInfo()
        Return slot(d, pattern, o)
    End Function

    Friend Shared Function idz(d As System.IO.DirectoryInfo, pattern As String, o As System.IO.SearchOption, slot As Func(Of System.IO.DirectoryInfo, String, System.IO.SearchOption, System.IO.FileInfo())) As System.IO.FileInfo()
        Return slot(d, pattern, o)
    End Function
End Class
