''' <summary>Calls of the form (Object, GTA.Math.Vector3, Boolean, Double).</summary>
Friend NotInheritable Class PedEffects
    ''' <summary>
    ''' Every field holds its own lambda, so no two fields share an instance. Most of them turn a
    ''' PedContext toward a position through TurnToward.
    ''' </summary>
    Friend Shared Target As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.App.PedBehaviorScript.PedContext).TurnToward(b, c, d)
    Friend Shared kqw As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.App.PedBehaviorScript.PedContext).TurnToward(b, c, d)
    Friend Shared ApplyProc As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.App.PedBehaviorScript.PedContext).TurnToward(b, c, d)
    Friend Shared ApplySlot As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.App.PedBehaviorScript.PedContext).TurnToward(b, c, d)
    ''' <summary>
    ''' kqt calls MoveToPosition instead of TurnToward, with the same Vector3, Boolean and Double
    ''' arguments.
    ''' </summary>
    Friend Shared kqt As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.App.PedBehaviorScript.PedContext).MoveToPosition(b, c, d)
    Friend Shared Slot1 As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.App.PedBehaviorScript.PedContext).TurnToward(b, c, d)
    Friend Shared TurnToward As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.App.PedBehaviorScript.PedContext).TurnToward(b, c, d)
    ''' <summary>
    ''' AtPosition also goes to MoveToPosition, not TurnToward.
    ''' </summary>
    Friend Shared AtPosition As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.App.PedBehaviorScript.PedContext).MoveToPosition(b, c, d)
    Friend Shared AtCenter As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.App.PedBehaviorScript.PedContext).TurnToward(b, c, d)
    Friend Shared ApplyFn As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.App.PedBehaviorScript.PedContext).TurnToward(b, c, d)
    ''' <summary>
    ''' DirectionalForce expects a GrabController rather than a PedContext. Passing a PedContext
    ''' here, or a GrabController to the other fields, throws InvalidCastException.
    ''' </summary>
    Friend Shared DirectionalForce As Action(Of Object, GTA.Math.Vector3, Boolean, Double) = Sub(a, b, c, d) DirectCast(a, Global.Grabbing.GrabController).ApplyDirectionalForce(b, c, d)

    ''' <summary>
    ''' Apply, Invoke, Play and kqx are the same pass-through, so which of the behaviours above runs
    ''' depends only on the slot passed.
    ''' </summary>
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
