''' <summary>Calls of the form (GrabAnimator, TGrabAnim, Boolean): the grab animation chosen in the menu.</summary>
Friend NotInheritable Class AnimationSync
    Friend Shared DefaultTarget As Action(Of Object, Grabbing.GrabController.GrabAnimator.TGrabAnim, Boolean) = Sub(a, anim, started) DirectCast(a, Grabbing.GrabController.GrabAnimator).StartGrabAnim(anim, started)

    Friend Shared Sub Apply(animator As Object, anim As Grabbing.GrabController.GrabAnimator.TGrabAnim, started As Boolean, slot As Action(Of Object, Grabbing.GrabController.GrabAnimator.TGrabAnim, Boolean))
        slot(animator, anim, started)
    End Sub
End Class
