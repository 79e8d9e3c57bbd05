''' <summary>Calls of the form () As Single: the gameplay camera's field of view, relative heading and relative pitch.</summary>
Friend NotInheritable Class TimeSource
    Friend Shared ixr As Func(Of Single) = Function() GTA.GameplayCamera.FieldOfView
    Friend Shared ValueAccessor As Func(Of Single) = ixr
    Friend Shared ixu As Func(Of Single) = Function() GTA.GameplayCamera.RelativeHeading
    Friend Shared ixv As Func(Of Single) = Function() GTA.GameplayCamera.RelativePitch

    Friend Shared Function GetValue(slot As Func(Of Single)) As Single
        Return slot()
    End Function

    Friend Shared Function ixw(slot As Func(Of Single)) As Single
        Return slot()
    End Function
End Class
