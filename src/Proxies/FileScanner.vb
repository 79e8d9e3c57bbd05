''' <summary>Calls of the form (ModManager, String, String, List(Of String)): ModManager.CreateDefaultFile(folder, pattern, files).</summary>
Friend NotInheritable Class FileScanner
    Friend Shared kkk As Action(Of Object, String, String, List(Of String)) = Sub(m As Object, f As String, p As String, l As List(Of String)) DirectCast(m, Menu2.ModManager).CreateDefaultFile(f, p, l)

    Friend Shared Sub kkl(manager As Object, folder As String, pattern As String, files As List(Of String), slot As Action(Of Object, String, String, List(Of String)))
        slot(manager, folder, pattern, files)
    End Sub
End Class
