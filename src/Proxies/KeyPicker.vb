''' <summary>Calls of the form (Keys, String, String, Boolean, Object) As Keys: Entity2.PickKey, waits for the key to assign.</summary>
Friend NotInheritable Class KeyPicker
    Friend Shared PickSlot As Func(Of System.Windows.Forms.Keys, String, String, Boolean, Object, System.Windows.Forms.Keys) = AddressOf PedTracking.PedSystem.Entity2.PickKey

    Friend Shared Function Pick(current As System.Windows.Forms.Keys, title As String, text As String, keepHelp As Boolean, timeoutMs As Object, slot As Func(Of System.Windows.Forms.Keys, String, String, Boolean, Object, System.Windows.Forms.Keys)) As System.Windows.Forms.Keys
        Return slot(current, title, text, keepHelp, timeoutMs)
    End Function
End Class
