''' <summary>Calls of the form (PedContext, Entity, Integer, Boolean, Double): the character reacts to a hit (sound, push, particles).</summary>
Friend NotInheritable Class AudioUtil
    ''' <summary>
    ''' jho casts context to PedContext and narrows range with CShort before calling UpdateBehavior.
    ''' A range such as 500 passes through as 500. One outside -32768 to 32767, say 40000, raises
    ''' OverflowException under Visual Basic's default overflow checking.
    ''' </summary>
    Friend Shared jho As Action(Of Object, GTA.Entity, Integer, Boolean, Double) = Sub(c, s, r, o, v) DirectCast(c, App.PedBehaviorScript.PedContext).UpdateBehavior(s, CShort(r), o, v)
    ''' <summary>
    ''' jhn and the seven fields after it copy jho at class initialization. jhn is declared after
    ''' jho, which keeps it from being Nothing.
    ''' </summary>
    Friend Shared jhn As Action(Of Object, GTA.Entity, Integer, Boolean, Double) = jho
    Friend Shared Update As Action(Of Object, GTA.Entity, Integer, Boolean, Double) = jho
    Friend Shared PlayOp As Action(Of Object, GTA.Entity, Integer, Boolean, Double) = jho
    Friend Shared PlayHandler As Action(Of Object, GTA.Entity, Integer, Boolean, Double) = jho
    Friend Shared Token As Action(Of Object, GTA.Entity, Integer, Boolean, Double) = jho
    Friend Shared DefaultTarget As Action(Of Object, GTA.Entity, Integer, Boolean, Double) = jho
    Friend Shared Slot1 As Action(Of Object, GTA.Entity, Integer, Boolean, Double) = jho
    Friend Shared PlaySound As Action(Of Object, GTA.Entity, Integer, Boolean, Double) = jho

    ''' <summary>
    ''' Run, jhp, Play and Invoke are the same forwarder. source, range, soundOnly and volume go to
    ''' the slot in that order, and the cast happens only inside the slot.
    ''' </summary>
    Friend Shared Sub Run(context As Object, source As GTA.Entity, range As Integer, soundOnly As Boolean, volume As Double, slot As Action(Of Object, GTA.Entity, Integer, Boolean, Double))
        slot(context, source, range, soundOnly, volume)
    End Sub

    Friend Shared Sub jhp(context As Object, source As GTA.Entity, range As Integer, soundOnly As Boolean, volume As Double, slot As Action(Of Object, GTA.Entity, Integer, Boolean, Double))
        slot(context, source, range, soundOnly, volume)
    End Sub

    Friend Shared Sub Play(context As Object, source As GTA.Entity, range As Integer, soundOnly As Boolean, volume As Double, slot As Action(Of Object, GTA.Entity, Integer, Boolean, Double))
        slot(context, source, range, soundOnly, volume)
    End Sub

    Friend Shared Sub Invoke(context As Object, source As GTA.Entity, range As Integer, soundOnly As Boolean, volume As Double, slot As Action(Of Object, GTA.Entity, Integer, Boolean, Double))
        slot(context, source, range, soundOnly, volume)
    End Sub
End Class
