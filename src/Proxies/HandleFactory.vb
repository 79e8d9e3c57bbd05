''' <summary>Calls of the form () As Integer: the handle of the looped effect started last.</summary>
Friend NotInheritable Class HandleFactory
    Friend Shared jfe As Func(Of Integer) = AddressOf Game.Animation.LastEffectHandle

    Friend Shared Function jfi(slot As Func(Of Integer)) As Integer
        Return slot()
    End Function
End Class
