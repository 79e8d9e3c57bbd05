''' <summary>Calls of the form (PedBehaviorScript, Keys): the script's own key handler, PedBehaviorScript.HandleKeyPress.</summary>
Friend NotInheritable Class KeySender
    Friend Shared Target01 As Action(Of Object, System.Windows.Forms.Keys) = Sub(s, k) DirectCast(s, App.PedBehaviorScript).HandleKeyPress(k)

    Friend Shared Sub Run(s As Object, key As System.Windows.Forms.Keys, slot As Action(Of Object, System.Windows.Forms.Keys))
        slot(s, key)
    End Sub
End Class
