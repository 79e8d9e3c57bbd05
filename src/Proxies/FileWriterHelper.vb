''' <summary>Calls of the form (Object, String): a line written to a new preset file, a menu row's text, loading a preset, syncing a folder, a caption, a blip's name, a menu's title.</summary>
Friend NotInheritable Class FileWriterHelper
    Friend Shared icm As Action(Of Object, String) = Sub(o As Object, s As String) DirectCast(o, System.IO.StreamWriter).WriteLine(s)
    Friend Shared icu As Action(Of Object, String) = Sub(o As Object, s As String) DirectCast(o, Menu.ScriptHost.MenuItem).Text = s
    Friend Shared icv As Action(Of Object, String) = Sub(o As Object, s As String) DirectCast(o, Menu2.ModManager).LoadConfig(s)
    Friend Shared Writer As Action(Of Object, String) = Sub(o As Object, s As String) DirectCast(o, App.PedBehaviorScript).SyncFolder(s)
    Friend Shared SetCaption As Action(Of Object, String) = Sub(o As Object, s As String) DirectCast(o, App.PedBehaviorScript.PedContext.StateBase).SetLabels(s)
    Friend Shared Target01 As Action(Of Object, String) = Sub(o As Object, s As String) DirectCast(o, GTA.Blip).Name = s
    Friend Shared WriteSlot As Action(Of Object, String) = Sub(o As Object, s As String) DirectCast(o, Menu.ScriptHost).AddItem(s, s)

    Friend Shared Sub Invoke(o As Object, text As String, slot As Action(Of Object, String))
        slot(o, text)
    End Sub

    Friend Shared Sub Run(o As Object, text As String, slot As Action(Of Object, String))
        slot(o, text)
    End Sub

    Friend Shared Sub Write(o As Object, text As String, slot As Action(Of Object, String))
        slot(o, text)
    End Sub

    Friend Shared Sub idc(o As Object, text As String, slot As Action(Of Object, String))
        slot(o, text)
    End Sub
End Class
