''' <summary>Calls of the form (Object, Keys): a key press handed to the script or to a menu.</summary>
Friend NotInheritable Class KeyDispatcher
    Friend Shared ToScript As Action(Of Object, System.Windows.Forms.Keys) = Sub(s, k) DirectCast(s, App.PedBehaviorScript).HandleKeyPress(k)
    Friend Shared ToOverlay As Action(Of Object, System.Windows.Forms.Keys) = Sub(m, k) DirectCast(m, PedTracking.PedSystem.Entity2).ProcessKeyInput(k)
    Friend Shared DispatchRoute As Action(Of Object, System.Windows.Forms.Keys) = Sub(s, k) DirectCast(s, App.PedBehaviorScript).DispatchMenuKey(k)

    Friend Shared Sub Dispatch(target As Object, key As System.Windows.Forms.Keys, slot As Action(Of Object, System.Windows.Forms.Keys))
        slot(target, key)
    End Sub
End Class
