''' <summary>Calls of the form (Entity, String, String, Double) As Boolean: the mod's tests of a playing anim against a phase.</summary>
Friend NotInheritable Class EntityCheck
    ''' <summary>
    ''' iyb is bound to Game.Animation.IsPlayingAnim and iyc to Game.Animation.IsPlayingAnimAfter.
    ''' The remaining fields copy one of them when the type initializes, so they must stay declared
    ''' after both. Reassigning iyb or iyc later leaves the copies unchanged.
    ''' </summary>
    Friend Shared iyb As Func(Of GTA.Entity, String, String, Double, Boolean) = AddressOf Global.Game.Animation.IsPlayingAnim
    Friend Shared iyc As Func(Of GTA.Entity, String, String, Double, Boolean) = AddressOf Global.Game.Animation.IsPlayingAnimAfter
    ''' <summary>
    ''' The fields from AnimCheck through AnimPlayingSlot all copy iyb, including HasReachedHandler,
    ''' so each of them calls IsPlayingAnim.
    ''' </summary>
    Friend Shared AnimCheck As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared AnimCheckSource As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared CheckA As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared CheckSlot As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared TargetA As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared CheckAnimHandler As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared HasReachedHandler As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared IsPlayingAnimSlot As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared Slot1 As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared Target As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared Primary As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared IsPlayingCall As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared IsPlayingHandler As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared IsPlayingOp As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared IsPlayingSlot As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared IsPlayingTarget As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared Playing As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared PlayingCall As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared Token As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared IsPlayingAnimProc As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared IsPlayingAnimProxy As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared IsPlayingAnimationHandle As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared PlayingAccessor As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    Friend Shared AnimPlayingSlot As Func(Of GTA.Entity, String, String, Double, Boolean) = iyb
    ''' <summary>
    ''' Only these four fields, CheckB, TargetB, AnimCheck2 and Secondary, copy iyc and so call
    ''' IsPlayingAnimAfter.
    ''' </summary>
    Friend Shared CheckB As Func(Of GTA.Entity, String, String, Double, Boolean) = iyc
    Friend Shared TargetB As Func(Of GTA.Entity, String, String, Double, Boolean) = iyc
    Friend Shared AnimCheck2 As Func(Of GTA.Entity, String, String, Double, Boolean) = iyc
    Friend Shared Secondary As Func(Of GTA.Entity, String, String, Double, Boolean) = iyc

    ''' <summary>
    ''' This returns exactly what slot returns for the entity, dictionary, clip and phase, with no
    ''' test of its own. A slot of Nothing throws NullReferenceException rather than giving False.
    ''' </summary>
    Friend Shared Function Check(e As GTA.Entity, dict As String, clip As String, phase As Double, slot As Func(Of GTA.Entity, String, String, Double, Boolean)) As Boolean
        Return slot(e, dict, clip, phase)
    End Function

    ''' <summary>
    ''' CheckAnim, like Check, only forwards; any reading of the phase happens inside the chosen
    ''' Game.Animation method.
    ''' </summary>
    Friend Shared Function CheckAnim(e As GTA.Entity, dict As String, clip As String, phase As Double, slot As Func(Of GTA.Entity, String, String, Double, Boolean)) As Boolean
        Return slot(e, dict, clip, phase)
    End Function

    ''' <summary>
    ''' HasReached runs whatever test slot holds: given HasReachedHandler it calls IsPlayingAnim,
    ''' and given AnimCheck2 it calls IsPlayingAnimAfter.
    ''' </summary>
    Friend Shared Function HasReached(e As GTA.Entity, dict As String, clip As String, phase As Double, slot As Func(Of GTA.Entity, String, String, Double, Boolean)) As Boolean
        Return slot(e, dict, clip, phase)
    End Function

    Friend Shared Function Invoke(e As GTA.Entity, dict As String, clip As String, phase As Double, slot As Func(Of GTA.Entity, String, String, Double, Boolean)) As Boolean
        Return slot(e, dict, clip, phase)
    End Function

    ''' <summary>
    ''' IsAnimBefore compares nothing itself. Its result is the slot's result, so with iyc it
    ''' returns what IsPlayingAnimAfter returns for the same arguments.
    ''' </summary>
    Friend Shared Function IsAnimBefore(e As GTA.Entity, dict As String, clip As String, phase As Double, slot As Func(Of GTA.Entity, String, String, Double, Boolean)) As Boolean
        Return slot(e, dict, clip, phase)
    End Function

    Friend Shared Function IsPlaying(e As GTA.Entity, dict As String, clip As String, phase As Double, slot As Func(Of GTA.Entity, String, String, Double, Boolean)) As Boolean
        Return slot(e, dict, clip, phase)
    End Function

    ''' <summary>
    ''' The name fixes nothing here: IsPlayingAnim(e, d, c, p, Secondary) calls IsPlayingAnimAfter.
    ''' </summary>
    Friend Shared Function IsPlayingAnim(e As GTA.Entity, dict As String, clip As String, phase As Double, slot As Func(Of GTA.Entity, String, String, Double, Boolean)) As Boolean
        Return slot(e, dict, clip, phase)
    End Function

    ''' <summary>
    ''' In IsPlayingAnimation too, the delegate, not the name, chooses between the two tests.
    ''' </summary>
    Friend Shared Function IsPlayingAnimation(e As GTA.Entity, dict As String, clip As String, phase As Double, slot As Func(Of GTA.Entity, String, String, Double, Boolean)) As Boolean
        Return slot(e, dict, clip, phase)
    End Function

    ''' <summary>
    ''' This has the same single return as the other eight functions.
    ''' </summary>
    Friend Shared Function iyd(e As GTA.Entity, dict As String, clip As String, phase As Double, slot As Func(Of GTA.Entity, String, String, Double, Boolean)) As Boolean
        Return slot(e, dict, clip, phase)
    End Function
End Class
