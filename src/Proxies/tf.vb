''' <summary>Calls of the form (String, Vector3, Boolean, Double, Double, Boolean, Boolean, Double) As br: Game.Animation.PlaySoundFile(path, position, ...), a 3-D sound at a point.</summary>
Friend NotInheritable Class tf
    Friend Shared jwh As Func(Of String, GTA.Math.Vector3, Boolean, Double, Double, Boolean, Boolean, Double, Global.Game.Animation.br) = AddressOf Global.Game.Animation.PlaySoundFile

    Friend Shared Function jwi(path As String, position As GTA.Math.Vector3, [loop] As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double, slot As Func(Of String, GTA.Math.Vector3, Boolean, Double, Double, Boolean, Boolean, Double, Global.Game.Animation.br)) As Global.Game.Animation.br
        Return slot(path, position, [loop], volume, range, ignoreDistance, fadeIn, duration)
    End Function
End Class
