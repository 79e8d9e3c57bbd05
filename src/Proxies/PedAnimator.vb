''' <summary>Calls of the form (Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean).</summary>
Friend NotInheritable Class PedAnimator
    ''' <summary>
    ''' CType converts the first argument to GTA.Ped at call time, so a non-Ped object throws
    ''' InvalidCastException and Nothing reaches PlayAnim as Nothing. The other twelve arguments go
    ''' to PlayAnim in order, so their positions must match its parameter list.
    ''' </summary>
    Friend Shared iye As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = Sub(a, b, c, d, e, f, g, h, i, j, k, l, m) Global.Game.Animation.PlayAnim(CType(a, GTA.Ped), b, c, d, e, f, g, h, i, j, k, l, m)
    ''' <summary>
    ''' This alias and each one after it copies iye's delegate reference when the class initializes,
    ''' in declaration order. Reassigning iye afterwards changes none of them, and reassigning one
    ''' alias changes only that alias.
    ''' </summary>
    Friend Shared PlayCall As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared Target As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared Key As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlayAnimHandler As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlayAnimProxy As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlayAnimProc As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlaySlot As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlayHandler As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared Token As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    ''' <summary>
    ''' PlayAnimationHandle, like every alias here, runs exactly what iye runs until a caller
    ''' assigns it a different delegate.
    ''' </summary>
    Friend Shared PlayAnimationHandle As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlayAnimationAccessor As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlayOp As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared Slot1 As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlayAnimSlot As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlaySource As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared Playback As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlayAnimationSlot As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared Op As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    Friend Shared PlayTarget As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye
    ''' <summary>
    ''' Handler is the last alias initialized; any alias declared above iye would copy Nothing
    ''' instead.
    ''' </summary>
    Friend Shared Handler As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean) = iye

    ''' <summary>
    ''' Invoke, Play, PlayAnim, PlayAnimation and iyf are interchangeable: each calls the slot
    ''' argument with all thirteen values unchanged and never reads the shared fields.
    ''' </summary>
    Friend Shared Sub Invoke(a As Object, b As String, c As String, d As Double, e As Global.Game.Animation.animFlags, f As Boolean, g As Double, h As Double, i As Boolean, j As String, k As Double, l As Integer, m As Boolean, slot As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean))
        slot(a, b, c, d, e, f, g, h, i, j, k, l, m)
    End Sub

    ''' <summary>
    ''' Passing Nothing as slot throws NullReferenceException, because the method has no default
    ''' delegate.
    ''' </summary>
    Friend Shared Sub Play(a As Object, b As String, c As String, d As Double, e As Global.Game.Animation.animFlags, f As Boolean, g As Double, h As Double, i As Boolean, j As String, k As Double, l As Integer, m As Boolean, slot As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean))
        slot(a, b, c, d, e, f, g, h, i, j, k, l, m)
    End Sub

    ''' <summary>
    ''' Passing iye or any alias as slot gives the Ped cast described above; another delegate passed
    ''' here may skip that cast.
    ''' </summary>
    Friend Shared Sub PlayAnim(a As Object, b As String, c As String, d As Double, e As Global.Game.Animation.animFlags, f As Boolean, g As Double, h As Double, i As Boolean, j As String, k As Double, l As Integer, m As Boolean, slot As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean))
        slot(a, b, c, d, e, f, g, h, i, j, k, l, m)
    End Sub

    ''' <summary>
    ''' The arguments a through m map one to one onto iye's lambda parameters.
    ''' </summary>
    Friend Shared Sub PlayAnimation(a As Object, b As String, c As String, d As Double, e As Global.Game.Animation.animFlags, f As Boolean, g As Double, h As Double, i As Boolean, j As String, k As Double, l As Integer, m As Boolean, slot As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean))
        slot(a, b, c, d, e, f, g, h, i, j, k, l, m)
    End Sub

    ''' <summary>
    ''' Any result from the slot is discarded, since the slot is an Action.
    ''' </summary>
    Friend Shared Sub iyf(a As Object, b As String, c As String, d As Double, e As Global.Game.Animation.animFlags, f As Boolean, g As Double, h As Double, i As Boolean, j As String, k As Double, l As Integer, m As Boolean, slot As Action(Of Object, String, String, Double, Global.Game.Animation.animFlags, Boolean, Double, Double, Boolean, String, Double, Integer, Boolean))
        slot(a, b, c, d, e, f, g, h, i, j, k, l, m)
    End Sub
End Class
