''' <summary>Calls of the form (Object) As Grabbing.GrabController.GrabAnimator.TGrabAnim.</summary>
Friend NotInheritable Class AnimSelector
    ''' <summary>
    ''' Selected returns the TGrabAnim chosen by GrabAnimator.ChooseGrabAnim; Invoke runs whichever
    ''' slot of this shape it is passed.
    ''' </summary>
    Friend Shared Selected As Func(Of Object, Grabbing.GrabController.GrabAnimator.TGrabAnim) = Function(o) DirectCast(o, Grabbing.GrabController.GrabAnimator).ChooseGrabAnim()

    Friend Shared Function Invoke(o As Object, slot As Func(Of Object, Grabbing.GrabController.GrabAnimator.TGrabAnim)) As Grabbing.GrabController.GrabAnimator.TGrabAnim
        Return slot(o)
    End Function
End Class
