''' <summary>Calls of the form (Object, GTA.Ped, Double).</summary>
Friend NotInheritable Class AnimationEffect
    ''' <summary>
    ''' Play makes the same Advance call as AnimControl.Secondary but is a separate delegate; Invoke
    ''' runs whatever slot it is given.
    ''' </summary>
    Friend Shared Play As Action(Of Object, GTA.Ped, Double) = Sub(h, p, v) DirectCast(h, Global.Game.Animation.RagdollData).Advance(p, v)

    Friend Shared Sub Invoke(handle As Object, ped As GTA.Ped, value As Double, slot As Action(Of Object, GTA.Ped, Double))
        slot(handle, ped, value)
    End Sub
End Class
