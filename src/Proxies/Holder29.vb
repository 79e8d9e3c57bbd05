''' <summary>Calls of the form (RagdollData, Ped, Double) As Boolean: Game.Animation.RagdollData.Advance(ped, factor).</summary>
Friend NotInheritable Class Holder29
    Friend Shared Holder29Slot01 As Func(Of Object, GTA.Ped, Double, Boolean) = Function(r, p, f) DirectCast(r, Global.Game.Animation.RagdollData).Advance(p, f)

    Friend Shared Function lsj(r As Object, ped As GTA.Ped, factor As Double, slot As Func(Of Object, GTA.Ped, Double, Boolean)) As Boolean
        Return slot(r, ped, factor)
    End Function
End Class
