''' <summary>Calls of the form (Ped, String, String, Double): stop a clip; SpeechHelper is another name of this class.</summary>
Friend NotInheritable Class AnimationPlayer
    ''' <summary>
    ''' The lambda passes ped, dict, clip and blendOut to Game.Animation.StopAnim unchanged and in
    ''' the same order, so each field below acts exactly like a direct StopAnim call.
    ''' </summary>
    Friend Shared FromPed As Action(Of GTA.Ped, String, String, Double) = Sub(p, d, c, s) Global.Game.Animation.StopAnim(p, d, c, s)
    ''' <summary>
    ''' Every alias here copies the delegate reference that FromPed held when the shared fields were
    ''' initialized, in declaration order. Reassigning FromPed later leaves the aliases on the old
    ''' delegate. Moving an alias above FromPed would leave it Nothing.
    ''' </summary>
    Friend Shared Key As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared Op As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared RunCall As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared StopHandler As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared StopOp As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared StopSlot As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared StopTarget As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared Token As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared izs As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared StopAnimProc As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared StopAnimProxy As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared StopAnimationHandle As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared StopAnimationHandler As Action(Of GTA.Ped, String, String, Double) = FromPed
    Friend Shared Target As Action(Of GTA.Ped, String, String, Double) = FromPed

    ''' <summary>
    ''' Invoke and the six subs after it all call the slot argument, not any field, so the caller
    ''' picks the target. A Nothing slot throws NullReferenceException before anything runs.
    ''' </summary>
    Friend Shared Sub Invoke(ped As GTA.Ped, dict As String, clip As String, blendOut As Double, slot As Action(Of GTA.Ped, String, String, Double))
        slot(ped, dict, clip, blendOut)
    End Sub

    Friend Shared Sub Run(ped As GTA.Ped, dict As String, clip As String, blendOut As Double, slot As Action(Of GTA.Ped, String, String, Double))
        slot(ped, dict, clip, blendOut)
    End Sub

    ''' <summary>
    ''' Stop is a Visual Basic keyword, so this name needs brackets. Its body is the same
    ''' pass-through as the rest.
    ''' </summary>
    Friend Shared Sub [Stop](ped As GTA.Ped, dict As String, clip As String, blendOut As Double, slot As Action(Of GTA.Ped, String, String, Double))
        slot(ped, dict, clip, blendOut)
    End Sub

    Friend Shared Sub StopAnim(ped As GTA.Ped, dict As String, clip As String, blendOut As Double, slot As Action(Of GTA.Ped, String, String, Double))
        slot(ped, dict, clip, blendOut)
    End Sub

    Friend Shared Sub StopAnimation(ped As GTA.Ped, dict As String, clip As String, blendOut As Double, slot As Action(Of GTA.Ped, String, String, Double))
        slot(ped, dict, clip, blendOut)
    End Sub

    Friend Shared Sub izt(ped As GTA.Ped, dict As String, clip As String, blendOut As Double, slot As Action(Of GTA.Ped, String, String, Double))
        slot(ped, dict, clip, blendOut)
    End Sub

    Friend Shared Sub sayFromPed(ped As GTA.Ped, dict As String, clip As String, blendOut As Double, slot As Action(Of GTA.Ped, String, String, Double))
        slot(ped, dict, clip, blendOut)
    End Sub
End Class
