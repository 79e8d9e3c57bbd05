''' <summary>Calls of the form (KeyEventArgs) As Keys: KeyEventArgs.KeyCode.</summary>
Friend NotInheritable Class KeyReader
    ''' <summary>
    ''' KeyCode leaves out the modifier flags, so Shift+A reads as A; Read only applies the slot.
    ''' </summary>
    Friend Shared KeyCode As Func(Of System.Windows.Forms.KeyEventArgs, System.Windows.Forms.Keys) = Function(e As System.Windows.Forms.KeyEventArgs) e.KeyCode

    Friend Shared Function Read(e As System.Windows.Forms.KeyEventArgs, slot As Func(Of System.Windows.Forms.KeyEventArgs, System.Windows.Forms.Keys)) As System.Windows.Forms.Keys
        Return slot(e)
    End Function
End Class
