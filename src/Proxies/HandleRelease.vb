''' <summary>Calls of the form (ByRef Integer): gives an unset sound id a new id from the game; Run is the (Integer) As Integer form.</summary>
Friend NotInheritable Class HandleRelease
    Friend Delegate Sub SoundIdGetter(ByRef soundId As Integer)

    Friend Shared jde As SoundIdGetter = AddressOf Game.Animation.GetSoundId
    Friend Shared Release As SoundIdGetter = jde
    Friend Shared Target01 As Func(Of Integer, Integer) = AddressOf System.Math.Abs

    Friend Shared Sub jdf(ByRef soundId As Integer, slot As SoundIdGetter)
        slot(soundId)
    End Sub

    Friend Shared Sub Invoke(ByRef soundId As Integer, slot As SoundIdGetter)
        slot(soundId)
    End Sub

    Friend Shared Function Run(value As Integer, slot As Func(Of Integer, Integer)) As Integer
        Return slot(value)
    End Function
End Class
