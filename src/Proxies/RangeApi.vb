''' <summary>Calls of the form () As Single: Game.LastFrameTime.</summary>
Friend NotInheritable Class RangeApi
    Friend Shared iiy As Func(Of Single) = Function() GTA.Game.LastFrameTime

    Friend Shared Function iiz(slot As Func(Of Single)) As Single
        Return slot()
    End Function
End Class
