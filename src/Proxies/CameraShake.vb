''' <summary>Calls of the form (Integer, Double): a camera shake, or the scale of a looped particle effect.</summary>
Friend NotInheritable Class CameraShake
    ''' <summary>
    ''' The Integer is cast to the CameraShake enum without a range check. The Double amplitude is
    ''' narrowed to Single, so it keeps only about seven significant digits.
    ''' </summary>
    Friend Shared jsz As Action(Of Integer, Double) = Sub(t, a) GTA.GameplayCamera.Shake(CType(t, GTA.CameraShake), CSng(a))
    Friend Shared ShakeCamera As Action(Of Integer, Double) = jsz
    Friend Shared ShakeHandler As Action(Of Integer, Double) = jsz
    Friend Shared ShakeOp As Action(Of Integer, Double) = jsz
    ''' <summary>
    ''' This delegate shares the (Integer, Double) signature but does something unrelated: it scales
    ''' the effect identified by h and passes the Double through without conversion. Target aliases
    ''' this delegate, not jsz.
    ''' </summary>
    Friend Shared jsy As Action(Of Integer, Double) = Sub(h, s) Game.Animation.SetEffectScale(h, s)
    Friend Shared Target As Action(Of Integer, Double) = jsy

    ''' <summary>
    ''' Run, Invoke, Shake and jta are identical forwarders, so despite its name, Shake scales an
    ''' effect when it is given jsy or Target.
    ''' </summary>
    Friend Shared Sub Run(value As Integer, amount As Double, slot As Action(Of Integer, Double))
        slot(value, amount)
    End Sub

    Friend Shared Sub Invoke(value As Integer, amount As Double, slot As Action(Of Integer, Double))
        slot(value, amount)
    End Sub

    Friend Shared Sub Shake(value As Integer, amount As Double, slot As Action(Of Integer, Double))
        slot(value, amount)
    End Sub

    Friend Shared Sub jta(value As Integer, amount As Double, slot As Action(Of Integer, Double))
        slot(value, amount)
    End Sub
End Class
