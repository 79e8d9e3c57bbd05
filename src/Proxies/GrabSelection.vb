''' <summary>Calls of the form (Object) As Grabbing.GrabController.GrabAnimator.TGrabAnim.</summary>
Friend NotInheritable Class GrabSelection
    ''' <summary>
    ''' Casts the object to GrabAnimator and returns what its ChooseGrabAnim gives; any other object
    ''' type makes DirectCast throw InvalidCastException.
    ''' </summary>
    Friend Shared Field As Func(Of Object, Grabbing.GrabController.GrabAnimator.TGrabAnim) = Function(o) DirectCast(o, Grabbing.GrabController.GrabAnimator).ChooseGrabAnim()

    Friend Shared Function [Get](o As Object, slot As Func(Of Object, Grabbing.GrabController.GrabAnimator.TGrabAnim)) As Grabbing.GrabController.GrabAnimator.TGrabAnim
        Return slot(o)
    End Function
End Class
