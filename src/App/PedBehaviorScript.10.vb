' Passes three diagnostic codes to Diagnostics2.Report in turn, then starts the default animation
' for this script instance.
Imports System.Runtime.CompilerServices
Imports GTA

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    ''' <summary>
    ''' NoInlining keeps this method as its own stack frame.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub RunSequence2()
        Diagnostics2.Report(Diagnostics2.Code1)
        Diagnostics2.Report(Diagnostics2.Code2)
        Diagnostics2.Report(Diagnostics2.Code3)
        AnimationPlayer2.Start(Me, AnimationPlayer2.DefaultAnimation)
    End Sub

End Class
End Namespace
