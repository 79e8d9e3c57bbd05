''' <summary>Calls of the form (Object, Double): a Sub(Double) of the object given.</summary>
Friend NotInheritable Class FrameDelay
    ''' <summary>
    ''' First, and dragFTypeAudio which copies it, stop the grab effect, while Second stops hand
    ''' effects; both need a GrabAnimator as the object.
    ''' </summary>
    Friend Shared First As Action(Of Object, Double) = Sub(o, v) DirectCast(o, Grabbing.GrabController.GrabAnimator).StopGrabEffect(v)
    Friend Shared dragFTypeAudio As Action(Of Object, Double) = First
    Friend Shared Second As Action(Of Object, Double) = Sub(o, v) DirectCast(o, Grabbing.GrabController.GrabAnimator).StopHandEffects(v)
    ''' <summary>
    ''' Needs an AttackState, not a PedContext.
    ''' </summary>
    Friend Shared Handler As Action(Of Object, Double) = Sub(o, v) DirectCast(o, App.PedBehaviorScript.AttackState).ChooseAttack(v)
    ''' <summary>
    ''' jkb and WaitOp below run ReduceProgress, unlike the other Wait-named fields, which run
    ''' PlayIntroAnimation.
    ''' </summary>
    Friend Shared jkb As Action(Of Object, Double) = Sub(o, v) DirectCast(o, App.PedBehaviorScript.PedContext).ReduceProgress(v)
    Private Shared _Wait As Action(Of Object, Double) = Sub(o, v) DirectCast(o, App.PedBehaviorScript.PedContext).PlayIntroAnimation(v)
    ''' <summary>
    ''' Returns the private _Wait delegate; it overloads the three-argument Wait below.
    ''' </summary>
    Friend Shared Function Wait() As Action(Of Object, Double)
        Return _Wait
    End Function
    Friend Shared WaitOp As Action(Of Object, Double) = jkb
    ''' <summary>
    ''' These four copy _Wait's reference, so they depend on _Wait being initialized above them.
    ''' </summary>
    Friend Shared PlayIntroAnimationOp As Action(Of Object, Double) = _Wait
    Friend Shared WaitHandler As Action(Of Object, Double) = _Wait
    Friend Shared jjr As Action(Of Object, Double) = _Wait
    Friend Shared jkc As Action(Of Object, Double) = _Wait
    ''' <summary>
    ''' Needs a PedContext.
    ''' </summary>
    Friend Shared jkd As Action(Of Object, Double) = Sub(o, v) DirectCast(o, App.PedBehaviorScript.PedContext).PlayCelebration(v)

    ''' <summary>
    ''' Apply, Invoke, Wait, dragForceF and jkl all pass the object and value to the given slot; the
    ''' object must be of the type that slot casts to, or DirectCast throws InvalidCastException.
    ''' </summary>
    Friend Shared Sub Apply(o As Object, value As Double, slot As Action(Of Object, Double))
        slot(o, value)
    End Sub

    Friend Shared Sub Invoke(o As Object, value As Double, slot As Action(Of Object, Double))
        slot(o, value)
    End Sub

    Friend Shared Sub Wait(o As Object, value As Double, slot As Action(Of Object, Double))
        slot(o, value)
    End Sub

    Friend Shared Sub dragForceF(o As Object, value As Double, slot As Action(Of Object, Double))
        slot(o, value)
    End Sub

    Friend Shared Sub jkl(o As Object, value As Double, slot As Action(Of Object, Double))
        slot(o, value)
    End Sub
End Class
