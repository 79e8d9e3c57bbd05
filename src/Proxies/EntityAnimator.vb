''' <summary>Calls of the form (Entity, String, String, Double): the mod's anim speed and anim time setters.</summary>
Friend NotInheritable Class EntityAnimator
    ''' <summary>
    ''' iyk is bound to Game.Animation.SetAnimSpeed and iyl to Game.Animation.SetAnimTime. Every
    ''' other field copies one of these two references when the type initializes, so they must stay
    ''' declared after both. Reassigning iyk or iyl later does not reach the copies.
    ''' </summary>
    Friend Shared iyk As Action(Of GTA.Entity, String, String, Double) = AddressOf Global.Game.Animation.SetAnimSpeed
    Friend Shared iyl As Action(Of GTA.Entity, String, String, Double) = AddressOf Global.Game.Animation.SetAnimTime
    ''' <summary>
    ''' iym copies iyl, so it sets anim time.
    ''' </summary>
    Friend Shared iym As Action(Of GTA.Entity, String, String, Double) = iyl
    ''' <summary>
    ''' From here through SpeedOp, every field copies iyk and so sets anim speed, including
    ''' SetValueSecond.
    ''' </summary>
    Friend Shared ApplySecond As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared AnimationAccessor As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared FirstMode As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared ModeA As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared OpA As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared AnimSpeedSet As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared SetSpeedSlot As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared Slot1 As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared SetAnimSpeedHandler As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared SetAnimSpeedProc As Action(Of GTA.Entity, String, String, Double) = iyk
    ''' <summary>
    ''' TimeProxy copies iyk, so it sets speed, not time.
    ''' </summary>
    Friend Shared TimeProxy As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared SpeedHandle As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared Key As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared SetSpeedHandler As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared SetSpeedSource As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared SetSpeedTarget As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared Token As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared SetValueSecond As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared Speed As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared Target As Action(Of GTA.Entity, String, String, Double) = iyk
    Friend Shared SpeedOp As Action(Of GTA.Entity, String, String, Double) = iyk
    ''' <summary>
    ''' From ApplyFirst through TimeOp, every field copies iyl and sets anim time. The pairs
    ''' ModeA/ModeB, OpA/OpB, Slot1/Slot2 and FirstMode/SecondMode split speed then time.
    ''' ApplyFirst/ApplySecond and SetValueFirst/SetValueSecond split them the other way round, time
    ''' then speed.
    ''' </summary>
    Friend Shared ApplyFirst As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared ModeB As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared OpB As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared SecondMode As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared SetAnimTime As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared SetTimeSlot As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared Slot2 As Action(Of GTA.Entity, String, String, Double) = iyl
    ''' <summary>
    ''' SpeedProxy copies iyl, so it sets time.
    ''' </summary>
    Friend Shared SpeedProxy As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared TimeHandle As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared SetTimeCall As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared SetValueFirst As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared Time As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared UpdateSlot As Action(Of GTA.Entity, String, String, Double) = iyl
    Friend Shared TimeOp As Action(Of GTA.Entity, String, String, Double) = iyl

    ''' <summary>
    ''' Entity, dictionary, clip and value go to slot in that order. The method name has no effect
    ''' on which setter runs, so SetAnimSpeed(e, d, c, 0.5, SetAnimTime) sets the anim time to 0.5.
    ''' A slot of Nothing throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Apply(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub

    Friend Shared Sub ApplyAnimation(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub

    Friend Shared Sub Invoke(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub

    ''' <summary>
    ''' Like all eleven methods here, this one only forwards to slot; speed is set only when a speed
    ''' delegate such as iyk is passed.
    ''' </summary>
    Friend Shared Sub SetAnimSpeed(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub

    Friend Shared Sub SetAnimValue(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub

    Friend Shared Sub SetAnimationValue(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub

    Friend Shared Sub SetSpeed(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub

    ''' <summary>
    ''' This sets time only when given a time delegate such as iyl or SetAnimTime; passed Speed, it
    ''' would set speed.
    ''' </summary>
    Friend Shared Sub SetTime(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub

    Friend Shared Sub SetValue(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub

    ''' <summary>
    ''' Update forwards like the rest, and slot alone decides what is updated.
    ''' </summary>
    Friend Shared Sub Update(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub

    ''' <summary>
    ''' This has the same forwarding body as the other ten methods.
    ''' </summary>
    Friend Shared Sub iyn(e As GTA.Entity, dict As String, clip As String, value As Double, slot As Action(Of GTA.Entity, String, String, Double))
        slot(e, dict, clip, value)
    End Sub
End Class
