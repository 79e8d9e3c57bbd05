''' <summary>Calls of the form (List(Of BlipRecord)): Game.Animation.BlipRecord.UpdateAll, the per-tick check of the entities sent flying.</summary>
Friend NotInheritable Class ListCalls
    Friend Shared Target01 As Action(Of List(Of Global.Game.Animation.BlipRecord)) = AddressOf Global.Game.Animation.BlipRecord.UpdateAll

    Friend Shared Sub Run(records As List(Of Global.Game.Animation.BlipRecord), slot As Action(Of List(Of Global.Game.Animation.BlipRecord)))
        slot(records)
    End Sub
End Class
