''' <summary>Calls of the form (Object, GTA.Math.Vector3, Boolean, Double).</summary>
Friend NotInheritable Class PedEffects
    ' Target not worked out yet: l own: PedContext Sub(Vector3, Boolean, Double)
    Friend Shared Target As Action(Of Object, GTA.Math.Vector3, Boolean, Double)
    ' Target not worked out yet: l own: PedContext turn/steer toward direction
    Friend Shared kqw As Action(Of Object, GTA.Math.Vector3, Boolean, Double)
    ' Target not worked out yet: l own: PedContext turn/steer toward direction
    Friend Shared ApplyProc As Action(Of Object, GTA.Math.Vector3, Boolean, Double)
    ' Target not worked out yet: l own: PedContext Sub(Vector3, Boolean, Double) (called on Context)
    Friend Shared ApplySlot As Action(Of Object, GTA.Math.Vector3, Boolean, Double)
    ' Target not worked out yet: l own: PedContext Sub(Vector3, Boolean, Double) - candidate SlideToPosition (file 44)
    Friend Shared kqt As Action(Of Object, GTA.Math.Vector3, Boolean, Double)
    ' Target not worked out yet: l own: PedContext turn/steer toward direction
    Friend Shared Slot1 As Action(Of Object, GTA.Math.Vector3, Boolean, Double)
    ' Target not worked out yet: l own: PedContext Sub(Vector3, Boolean, Double) - candidate SlideToPosition (file 44)
    Friend Shared TurnToward As Action(Of Object, GTA.Math.Vector3, Boolean, Double)
    ' Target not worked out yet: l own: PedContext Sub(Vector3, Boolean, Double)
    Friend Shared AtPosition As Action(Of Object, GTA.Math.Vector3, Boolean, Double)
    ' Target not worked out yet: l own: PedContext Sub(Vector3, Boolean, Double)
    Friend Shared AtCenter As Action(Of Object, GTA.Math.Vector3, Boolean, Double)
    ' Target not worked out yet: l own: PedContext Sub(Vector3, Boolean, Double)
    Friend Shared ApplyFn As Action(Of Object, GTA.Math.Vector3, Boolean, Double)
    Friend Shared DirectionalForce As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.Grabbing.GrabController).ApplyDirectionalForce(b, c, d)

    Friend Shared Sub Apply(a As Object, b As GTA.Math.Vector3, c As Boolean, d As Double, slot As Action(Of Object, GTA.Math.Vector3, Boolean, Double))
        slot(a, b, c, d)
    End Sub

    Friend Shared Sub Invoke(a As Object, b As GTA.Math.Vector3, c As Boolean, d As Double, slot As Action(Of Object, GTA.Math.Vector3, Boolean, Double))
        slot(a, b, c, d)
    End Sub

    Friend Shared Sub Play(a As Object, b As GTA.Math.Vector3, c As Boolean, d As Double, slot As Action(Of Object, GTA.Math.Vector3, Boolean, Double))
        slot(a, b, c, d)
    End Sub

    Friend Shared Sub kqx(a As Object, b As GTA.Math.Vector3, c As Boolean, d As Double, slot As Action(Of Object, GTA.Math.Vector3, Boolean, Double))
        slot(a, b, c, d)
    End Sub
End Class
