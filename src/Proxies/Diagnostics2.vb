''' <summary>Calls of the form () with no result.</summary>
Friend NotInheritable Class Diagnostics2
    ' The pair made at the start of every constructor; no visible effect is expected of it.
    Friend Shared hzj As Action = AddressOf Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions
    Friend Shared hzk As Action = AddressOf Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack
    Friend Shared PrepareSlot As Action = hzj
    Friend Shared StartSlot As Action = hzk

    Friend Shared Sub iad(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Invoke(slot As Action)
        slot()
    End Sub
End Class
