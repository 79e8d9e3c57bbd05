''' <summary>Calls of the form (Object, GTA.Math.Vector3, Double, Boolean, Boolean).</summary>
Friend NotInheritable Class PositionMover
    ''' <summary>
    ''' Casts the first argument to Grabbing.GrabController and calls its Apply with the other four
    ''' values in the same order; khb below only forwards to the slot given.
    ''' </summary>
    Friend Shared kgz As Action(Of Object, GTA.Math.Vector3, Double, Boolean, Boolean) = Sub(o, v, s, u, f) DirectCast(o, Grabbing.GrabController).Apply(v, s, u, f)

    Friend Shared Sub khb(o As Object, position As GTA.Math.Vector3, scale As Double, suppressed As Boolean, forced As Boolean, slot As Action(Of Object, GTA.Math.Vector3, Double, Boolean, Boolean))
        slot(o, position, scale, suppressed, forced)
    End Sub
End Class
