''' <summary>Calls of the form ().</summary>
Friend NotInheritable Class ScriptHelpers
    ''' <summary>
    ''' All seven fields hold the same GTA.Script.Yield delegate, so Notify, ResetFn, ShutdownSlot
    ''' and the rest each just yield the script.
    ''' </summary>
    Friend Shared jxw As Action = AddressOf GTA.Script.Yield
    Friend Shared jxx As Action = jxw
    Friend Shared Notify As Action = jxw
    Friend Shared ResetFn As Action = jxw
    Friend Shared Handler As Action = jxw
    Friend Shared ShutdownSlot As Action = jxw
    Friend Shared ExecuteHandler As Action = jxw

    ''' <summary>
    ''' Execute, Pause, Reset, Run and jya each call slot once and do nothing else.
    ''' </summary>
    Friend Shared Sub Execute(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Pause(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Reset(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Run(slot As Action)
        slot()
    End Sub

    Friend Shared Sub jya(slot As Action)
        slot()
    End Sub
End Class
