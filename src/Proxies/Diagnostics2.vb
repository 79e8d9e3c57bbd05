''' <summary>Calls of the form ().</summary>
Friend NotInheritable Class Diagnostics2
    ''' <summary>
    ''' hzj, hzk, hzn and hzv are the base delegates. Every other field copies hzj, hzk or hzn; hzv
    ''' has no copy.
    ''' </summary>
    Friend Shared hzj As Action = AddressOf Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions
    ''' <summary>
    ''' EnsureSufficientExecutionStack throws InsufficientExecutionStackException when too little
    ''' stack is left, so any slot bound to hzk, such as StartSlot, Code2 or SecondCheck, can throw.
    ''' </summary>
    Friend Shared hzk As Action = AddressOf Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack
    ''' <summary>
    ''' ClearProjectError resets the Visual Basic Err object. hzr, RunFunc, ClearErrorHandler,
    ''' ResetAction, DefaultCode, DefaultKey and PauseToken do only that.
    ''' </summary>
    Friend Shared hzn As Action = AddressOf Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError
    Friend Shared hzv As Action = AddressOf Runtime.CompilerServices.RuntimeHelpers.ProbeForSufficientStack
    Friend Shared PrepareSlot As Action = hzj
    Friend Shared StartSlot As Action = hzk
    Friend Shared hzr As Action = hzn
    Friend Shared Code1 As Action = hzj
    Friend Shared Code2 As Action = hzk
    Friend Shared Code3 As Action = hzj
    Friend Shared RegisterOpA As Action = hzj
    Friend Shared RegisterOpB As Action = hzk
    Friend Shared RunFunc As Action = hzn
    Friend Shared FirstHandler As Action = hzj
    Friend Shared SecondHandler As Action = hzk
    Friend Shared MarkerA As Action = hzj
    Friend Shared MarkerB As Action = hzk
    Friend Shared ClearErrorHandler As Action = hzn
    Friend Shared FirstHandle As Action = hzj
    Friend Shared SecondHandle As Action = hzk
    Friend Shared ResetAction As Action = hzn
    Friend Shared FirstFn As Action = hzj
    Friend Shared SecondFn As Action = hzk
    Friend Shared FirstCheck As Action = hzj
    Friend Shared SecondCheck As Action = hzk
    Friend Shared DefaultCode As Action = hzn
    Friend Shared Hook1 As Action = hzj
    Friend Shared Hook2 As Action = hzk
    Friend Shared DefaultKey As Action = hzn
    Friend Shared PauseToken As Action = hzn

    ''' <summary>
    ''' The ten subs here can stand in for one another: each calls the slot with no arguments, so
    ''' the field passed decides what happens, not the method name.
    ''' </summary>
    Friend Shared Sub Check(slot As Action)
        slot()
    End Sub

    Friend Shared Sub ClearError(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Execute(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Invoke(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Pause(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Register(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Report(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Run(slot As Action)
        slot()
    End Sub

    Friend Shared Sub Touch(slot As Action)
        slot()
    End Sub

    Friend Shared Sub iad(slot As Action)
        slot()
    End Sub
End Class
