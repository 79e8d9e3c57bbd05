''' <summary>Calls of the form (Object, GTA.Entity, Double, Boolean, Boolean, Integer, GTA.Math.Vector3).</summary>
Friend NotInheritable Class MoveRelay
    ''' <summary>
    ''' The arguments reach GrabController.MoveTo in the same order; a first argument that is not a
    ''' GrabController makes DirectCast throw.
    ''' </summary>
    Friend Shared kgw As Action(Of Object, GTA.Entity, Double, Boolean, Boolean, Integer, GTA.Math.Vector3) = Sub(o, e, s, r, p, t, v) DirectCast(o, Grabbing.GrabController).MoveTo(e, s, r, p, t, v)

    ''' <summary>
    ''' kgy only calls through slot, so any delegate of this shape can take kgw's place.
    ''' </summary>
    Friend Shared Sub kgy(o As Object, e As GTA.Entity, speed As Double, running As Boolean, precise As Boolean, timeout As Integer, position As GTA.Math.Vector3, slot As Action(Of Object, GTA.Entity, Double, Boolean, Boolean, Integer, GTA.Math.Vector3))
        slot(o, e, speed, running, precise, timeout, position)
    End Sub
End Class
